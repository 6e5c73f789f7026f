' Holds one editable 2D shape: its kind, an ordered list of points, an offset, a rotation, two
' flip flags and a selection flag. Clone is the only logic. Every other member reads or writes its
' backing field with no checks, so any value, including an empty or replaced point list, is
' accepted.
Imports System.Drawing

Public Class TShapesX

    ''' <summary>
    ''' The shape kind is stored but never consulted here, so the number of points a Line, Spline or
    ''' Circle needs is not enforced by this class.
    ''' </summary>
    Public Enum TShapeTypes
        Line
        Spline
        Circle
    End Enum

    Private _ShapeType As TShapeTypes
    Private _OffsetX As Single = 0.0F
    Private _OffsetY As Single = 0.0F
    Private _RotationY As Single = 0.0F
    ''' <summary>
    ''' Each new shape starts with its own empty list. The PointList setter can still swap it for a
    ''' list shared with another owner.
    ''' </summary>
    Private _PointList As New List(Of PointF)
    Private _FlipX As Boolean = False
    Private _FlipZ As Boolean = False
    Private _Selected As Boolean = False

    ''' <summary>
    ''' MemberwiseClone copies every field, which would leave the copy sharing this shape's point
    ''' list. Giving the copy a fresh list and adding each point separates them, so editing one
    ''' shape's points leaves the other's unchanged. PointF is a structure, so each Add copies the
    ''' coordinates. For example, a clone of a shape with points (0,0) and (5,2) gets its own
    ''' two-item list, and moving the copy's offset or points leaves the original as it was.
    ''' </summary>
    Public Function Clone() As Object
        Dim RetShape As TShapesX = MyBase.MemberwiseClone
        RetShape.PointList = New List(Of PointF)
        For Each Point As PointF In Me.PointList
            RetShape.PointList.Add(Point)
        Next
        Return RetShape
    End Function


    Public Property OffsetX() As Single
        Get
            Return _OffsetX
        End Get
        Set(ByVal value As Single)
            _OffsetX = value
        End Set
    End Property

    Public Property OffsetY() As Single
        Get
            Return _OffsetY
        End Get
        Set(ByVal value As Single)
            _OffsetY = value
        End Set
    End Property

    Public Property RotationY() As Single
        Get
            Return _RotationY
        End Get
        Set(ByVal value As Single)
            _RotationY = value
        End Set
    End Property


    Public Property PointList() As List(Of PointF)
        Get
            Return _PointList
        End Get
        Set(ByVal value As List(Of PointF))
            _PointList = value
        End Set
    End Property

    Public Property ShapeType() As TShapeTypes
        Get
            Return _ShapeType
        End Get
        Set(ByVal value As TShapeTypes)
            _ShapeType = value
        End Set
    End Property

    Public Property FlipX() As Boolean
        Get
            Return _FlipX
        End Get
        Set(ByVal value As Boolean)
            _FlipX = value
        End Set
    End Property

    Public Property FlipZ() As Boolean
        Get
            Return _FlipZ
        End Get
        Set(ByVal value As Boolean)
            _FlipZ = value
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return _Selected
        End Get
        Set(ByVal value As Boolean)
            _Selected = value
        End Set
    End Property

End Class
