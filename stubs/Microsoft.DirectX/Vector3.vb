' Replacement (stand-in) for Managed DirectX's Microsoft.DirectX.Vector3: a 3-component single
' precision vector with writable X, Y, Z fields.
Namespace Microsoft.DirectX

    <Serializable>
    Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(valueX As Single, valueY As Single, valueZ As Single)
            X = valueX : Y = valueY : Z = valueZ
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format(Globalization.CultureInfo.InvariantCulture, "X: {0} Y: {1} Z: {2}", X, Y, Z)
        End Function
    End Structure

End Namespace
