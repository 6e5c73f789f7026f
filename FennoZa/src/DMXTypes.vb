' Defines small data types: a selectable 2D point, a 3D vector, and a light colour held as red,
' green, blue, white, amber and intensity bytes. CalculatePrevColor turns such a colour into a
' screen Color. White adds to all three channels, and amber adds fully to red and at 0.49 to
' green. A mix whose strongest channel exceeds 1 is scaled so that channel becomes full, and
' intensity then scales all three linearly.
Imports System.Drawing

''' <summary>
''' The constructor sets only the coordinates, so Selected starts False.
''' </summary>
Public Structure tpStützpunkt
    Dim x As Single
    Dim y As Single
    Dim Selected As Boolean
    Public Sub New(ByVal px As Single, ByVal py As Single)
        x = px
        y = py
    End Sub
End Structure

Public Class TLightColorDefined
    Public red As Byte
    Public green As Byte
    Public blue As Byte
    Public white As Byte
    Public amber As Byte
    Public intensity As Byte

    Public CellX As Integer
    Public CellY As Integer

    Public Sub New(ByVal r As Byte, _
                         ByVal g As Byte, _
                         ByVal b As Byte, _
                         ByVal w As Byte, _
                         ByVal a As Byte, _
                         ByVal i As Byte)
        red = r
        green = g
        blue = b
        white = w
        amber = a
        intensity = i
    End Sub

    Public Sub New()

    End Sub

   
    ''' <summary>
    ''' Every field is a Byte or an Integer, so the memberwise copy shares nothing with the
    ''' original.
    ''' </summary>
    Public Function Clone() As Object
        Return Me.MemberwiseClone
    End Function


    Public Shared Function CalculatePrevColor(ByVal LC As TLightColorDefined) As Color
        If LC Is Nothing Then Return Color.Black
        Return CalculatePrevColor(LC.red, LC.green, LC.blue, LC.white, LC.amber, LC.intensity)
    End Function

    ''' <summary>
    ''' Example with r=255, w=255, everything else 0 and d=255: the sums are 2, 1 and 1, max is 2,
    ''' and the result is 255, 127, 127. When max is at most 1 the sums are not stretched, so a dim
    ''' colour stays dim.
    ''' </summary>
    Public Shared Function CalculatePrevColor(ByVal r As Integer, _
                                              ByVal g As Integer, _
                                              ByVal b As Integer, _
                                              ByVal w As Integer, _
                                              ByVal amber As Integer, _
                                              ByVal d As Integer) As Color

        ' Farbe aus DMX-Werten berechnen

        Dim max As Single

        ' 1. VProj-Werte auf negative DMX-Renderwerte zurückrechnen
        Dim rr As Single = (1 / 255 * (r + w) + (1 / 255 * amber * 1))
        Dim gr As Single = (1 / 255 * (g + w) + (1 / 255 * amber * 0.49))
        Dim br As Single = (1 / 255 * (b + w) + (1 / 255 * amber * 0))

        ' 2. Farbfaktoren zurück auf negativ Color-Werte rechnen
        max = rr
        If gr > max Then max = gr
        If br > max Then max = br
        ' 3. RGB-Werte auf positiv Color-Werte aufblasen
        If max <= 0 Then Return Color.Black

        Dim RC As Single = (r + w + amber * 1) / max
        Dim GC As Single = ((g + w) + (amber * 0.49)) / max
        Dim WC As Single = ((b + w + (amber * 0))) / max

        ' 4. Normieren auf 1
        'Bei max < 1 keine Berechnung!
        If max <= 1 Then
            RC = (r + w + amber * 1)
            GC = (g + w) + (amber * 0.49)
            WC = (b + w) + (amber * 0)
        End If

        'DFaktor
        Dim DFac As Single = d

        ' 5. Farbverlauf-Werte auf DMX-Werte zurückrechnen und an Maskenbildungsprozess weitergeben
        Dim rztr As Integer = Int(RC / 255 * DFac)
        Dim rztg As Integer = Int(GC / 255 * DFac)
        Dim rztb As Integer = Int(WC / 255 * DFac)


        ' Gültigkeitsprüfung
        If rztr < 0 Then rztr = 0
        If rztg < 0 Then rztg = 0
        If rztb < 0 Then rztb = 0

        ' Clamping matters when d is above 255; it keeps Color.FromArgb, which rejects values
        ' outside 0..255, from throwing.
        If rztr > 255 Then rztr = 255
        If rztg > 255 Then rztg = 255
        If rztb > 255 Then rztb = 255

        Return Color.FromArgb(rztr, rztg, rztb)
    End Function
End Class
''' <summary>
''' Because this is a structure, assignment already copies X, Y and Z; Clone returns the same values
''' boxed as Object.
''' </summary>
Public Structure TVector3D
    Private _X As Single
    Public Property X() As Single
        Get
            Return _X
        End Get
        Set(ByVal value As Single)
            _X = value
        End Set
    End Property

    Private _Y As Single
    Public Property Y() As Single
        Get
            Return _Y
        End Get
        Set(ByVal value As Single)
            _Y = value
        End Set
    End Property

    Private _Z As Single
    Public Property Z() As Single
        Get
            Return _Z
        End Get
        Set(ByVal value As Single)
            _Z = value
        End Set
    End Property

    Public Sub New(ByVal px As Single, ByVal py As Single, ByVal pz As Single)
        X = px
        Y = py
        Z = pz
    End Sub


    ''' <summary>
    ''' Creates a duplicate of this vector.
    ''' </summary>
    Public Function Clone() As Object
        Return Me.MemberwiseClone
    End Function

End Structure
