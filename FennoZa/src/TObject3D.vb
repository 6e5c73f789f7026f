' Scene object that draws a model from the file in File3D. Its flags (billboard, lighting, video
' texture, blending, shadow casting) are set through plain property wrappers. Every constructor
' tags the object as WorldObject. Clone copies the object and its child subtree.
Imports Microsoft.DirectX.Direct3D
Imports Engine.Types

Public Class TObject3D
  Inherits TNullObject
  ' Included in Switch-> IsDummy = True, IsGroup = False

  'Object file name
  Private _File3D As String
  Public Property File3D() As String
    Get
      Return _File3D
    End Get
    Set(ByVal value As String)
      _File3D = value
    End Set
  End Property

  Private _IsBillboard As Boolean = False
  Public Property IsBillboard() As Boolean
    Get
      Return _IsBillboard
    End Get
    Set(ByVal value As Boolean)
      _IsBillboard = value
    End Set
  End Property

  Private _GetLight As Boolean = True
  Public Property GetLight() As Boolean
    Get
      Return _GetLight
    End Get
    Set(ByVal value As Boolean)
      _GetLight = value
    End Set
  End Property

  Private _VideoTexture As String
  Public Property VideoTexture() As String
    Get
      Return _VideoTexture
    End Get
    Set(ByVal value As String)
      _VideoTexture = value
    End Set
  End Property

  Private _Blended As Boolean = False
  Public Property Blended() As Boolean
    Get
      Return _Blended
    End Get
    Set(ByVal value As Boolean)
      _Blended = value
    End Set
  End Property

  Private _CastShadow As Boolean = True
  Public Property CastShadow() As Boolean
    Get
      Return Me._CastShadow
    End Get
    Set(ByVal value As Boolean)
      Me._CastShadow = value
    End Set
  End Property

  Public Sub New()
    ObjectType = TObjectType.WorldObject
  End Sub

  ''' <summary>
  ''' Each constructor sets ObjectType itself because they do not call one another. Only the
  ''' parameterless base constructor runs first.
  ''' </summary>
  Public Sub New(ByVal mName As String)
    ObjectType = TObjectType.WorldObject
    Name = mName
  End Sub

  Public Sub New(ByVal mName As String, ByVal mFile As String)
    ObjectType = TObjectType.WorldObject
    Name = mName
    File3D = mFile
  End Sub

#Region "ICloneable Members"

  ''' <summary>
  ''' Overloads with the same signature hides the base Clone. A call through a TNullObject or
  ''' ICloneable reference still runs the base version, which also renews TempGUID. This version
  ''' keeps the source's TempGUID.
  ''' </summary>
  Public Overloads Function Clone() As Object

    Dim obj As TObject3D = MemberwiseClone()

    obj.Childs = New List(Of Object)
    For Each it In Me.Childs
      obj.Childs.Add(it.clone)
    Next

    Return obj

  End Function

#End Region

  ''' <summary>
  ''' Returns Name as it is, which is Nothing until a name is set.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return Name
  End Function
End Class
