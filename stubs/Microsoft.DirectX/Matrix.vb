' Replacement (stand-in) for Managed DirectX's Microsoft.DirectX.Matrix: a 4x4 single precision
' matrix in the Direct3D row-vector convention (a point is a row vector multiplied from the left,
' the translation sits in M41..M43, and Multiply(a, b) applies a first, then b).
Namespace Microsoft.DirectX

    <Serializable>
    Public Structure Matrix
        Public M11 As Single, M12 As Single, M13 As Single, M14 As Single
        Public M21 As Single, M22 As Single, M23 As Single, M24 As Single
        Public M31 As Single, M32 As Single, M33 As Single, M34 As Single
        Public M41 As Single, M42 As Single, M43 As Single, M44 As Single

        ''' <summary>A new identity matrix.</summary>
        Public Shared ReadOnly Property Identity As Matrix
            Get
                Dim m As New Matrix()
                m.M11 = 1.0F : m.M22 = 1.0F : m.M33 = 1.0F : m.M44 = 1.0F
                Return m
            End Get
        End Property

        ''' <summary>Makes this matrix a rotation by angle radians about the x-axis.</summary>
        Public Sub RotateX(angle As Single)
            Dim c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            SetIdentity()
            M22 = c : M23 = s
            M32 = -s : M33 = c
        End Sub

        ''' <summary>Makes this matrix a rotation by angle radians about the y-axis.</summary>
        Public Sub RotateY(angle As Single)
            Dim c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            SetIdentity()
            M11 = c : M13 = -s
            M31 = s : M33 = c
        End Sub

        ''' <summary>Makes this matrix a rotation by angle radians about the z-axis.</summary>
        Public Sub RotateZ(angle As Single)
            Dim c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            SetIdentity()
            M11 = c : M12 = s
            M21 = -s : M22 = c
        End Sub

        Private Sub SetIdentity()
            M11 = 1.0F : M12 = 0 : M13 = 0 : M14 = 0
            M21 = 0 : M22 = 1.0F : M23 = 0 : M24 = 0
            M31 = 0 : M32 = 0 : M33 = 1.0F : M34 = 0
            M41 = 0 : M42 = 0 : M43 = 0 : M44 = 1.0F
        End Sub

        ''' <summary>The product left * right.</summary>
        Public Shared Function Multiply(left As Matrix, right As Matrix) As Matrix
            Dim a As Single(,) = left.ToArray(), b As Single(,) = right.ToArray()
            Dim r(3, 3) As Single
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    Dim sum As Double = 0
                    For k As Integer = 0 To 3
                        sum += CDbl(a(i, k)) * b(k, j)
                    Next
                    r(i, j) = CSng(sum)
                Next
            Next
            Return FromArray(r)
        End Function

        Public Shared Operator *(left As Matrix, right As Matrix) As Matrix
            Return Multiply(left, right)
        End Operator

        Private Function ToArray() As Single(,)
            Return New Single(,) {{M11, M12, M13, M14}, {M21, M22, M23, M24}, {M31, M32, M33, M34}, {M41, M42, M43, M44}}
        End Function

        Private Shared Function FromArray(r As Single(,)) As Matrix
            Dim m As Matrix
            m.M11 = r(0, 0) : m.M12 = r(0, 1) : m.M13 = r(0, 2) : m.M14 = r(0, 3)
            m.M21 = r(1, 0) : m.M22 = r(1, 1) : m.M23 = r(1, 2) : m.M24 = r(1, 3)
            m.M31 = r(2, 0) : m.M32 = r(2, 1) : m.M33 = r(2, 2) : m.M34 = r(2, 3)
            m.M41 = r(3, 0) : m.M42 = r(3, 1) : m.M43 = r(3, 2) : m.M44 = r(3, 3)
            Return m
        End Function
    End Structure

End Namespace
