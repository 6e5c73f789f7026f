''' <summary>
''' The DMX input/output matrix of a project. No settings are kept in it yet.
''' </summary>
Public Class TDMXMatrix
End Class
