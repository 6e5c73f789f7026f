' RotateVector turns the point vecIN about the centre vecNULL by the angles in vecRotate, in
' radians, using DirectX matrices.
Imports Microsoft.DirectX
Public Class Tools

    Public Shared Function RotateVector(ByVal vecNULL As Vector3, ByVal vecIN As Vector3, ByVal vecRotate As Vector3) As Vector3
        Dim MX As Matrix = Matrix.Identity
        Dim MY As Matrix = Matrix.Identity
        Dim MutationMatrix As Matrix = Matrix.Identity
        Dim ShiftMatrix As Matrix = Matrix.Identity
        Dim m As Matrix

        ' The offset sits in the translation row, so multiplying by the rotations turns the offset
        ' itself.
        ShiftMatrix.M41 = (vecIN.X - vecNULL.X)
        ShiftMatrix.M42 = (vecIN.Y - vecNULL.Y)
        ShiftMatrix.M43 = (vecIN.Z - vecNULL.Z)

        ' X-Achse drehen
        MX.RotateX(vecRotate.X)

        ' Y-Achse drehen
        MY.RotateY(vecRotate.Y)

        ' Z-Achse drehen
        MutationMatrix.RotateZ(vecRotate.Z)

        ' Drehmatrix errechnen
        m = Matrix.Identity
        ' Rotations apply in the order X, then Z, then Y.
        m = Matrix.Multiply(ShiftMatrix, MX)
        m = Matrix.Multiply(m, MutationMatrix)
        m = Matrix.Multiply(m, MY)

        'Positionsmatrix errechnen
        Dim vecReturn As Vector3
        ' E.g. centre (0,0,0), point (1,0,0) and a Z angle of π/2 give about (0,1,0).
        vecReturn.X = m.M41 + vecNULL.X
        vecReturn.Y = m.M42 + vecNULL.Y
        vecReturn.Z = m.M43 + vecNULL.Z
        Return vecReturn
    End Function

End Class
