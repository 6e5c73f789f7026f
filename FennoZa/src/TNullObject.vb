' Base node of the object tree. It holds a name, two identity strings, a type tag, a child list, a
' link to the parent, a transform (rotation, scale and position) and a visibility flag. The
' ComponentModel attributes control how these appear in a property grid, and Browsable(False)
' hides the internal members. Clone copies the node and, recursively, every child, so the copy
' gets its own subtree.
Imports Engine.Types
Imports System.ComponentModel

Public Class TNullObject
  Implements ICloneable

  <Category("Type")> Public Property Name As String

  ''' <summary>
  ''' Set to a new value for each instance and again in Clone, so a clone can be told apart from its
  ''' source.
  ''' </summary>
  <Browsable(False)> Public Property TempGUID As String = System.Guid.NewGuid.ToString

  ''' <summary>
  ''' Unlike TempGUID, this value is carried over unchanged by MemberwiseClone, so a clone shares
  ''' its GUID with the source.
  ''' </summary>
  Private _GUID As String = System.Guid.NewGuid.ToString
  <Browsable(False)> Public Property GUID() As String
    Get
      Return _GUID
    End Get
    Set(ByVal value As String)
      _GUID = value
    End Set
  End Property

  ' Include Switch-> IsDummy = True, IsGroup = False
  <Browsable(False)> Public Property ObjectType() As TObjectType = TObjectType.NullObject

  'Object childs collection
  <Browsable(False)> Public Property Childs() As List(Of Object) = New List(Of Object)

  'Child count
  <Browsable(False)> Public Property ChildCount() As Integer

  'Visibility (Is Hidden = no render)
  <Browsable(True)> Public Overridable Property Visible() As Boolean = True

  'Rotation in degree
  <Browsable(True), DisplayName("Rotation X axis (degree)"), Category("Display")> Public Overridable Property RotX() As Single
  <Browsable(True), DisplayName("Rotation Y axis (degree)"), Category("Display")> Public Overridable Property RotY() As Single
  <Browsable(True), DisplayName("Rotation Z axis (degree)"), Category("Display")> Public Overridable Property RotZ() As Single

  'Real size are dependet to the setting within the cabMaker
  <Browsable(True), DisplayName("Scale X (factor)"), Category("Display")> Public Property ScaleX() As Single = 1
  <Browsable(True), DisplayName("Scale Y (factor)"), Category("Display")> Public Property ScaleY() As Single = 1
  <Browsable(True), DisplayName("Scale Z (factor)"), Category("Display")> Public Property ScaleZ() As Single = 1

  'Distance to the parent object
  <Browsable(True), DisplayName("Position X (cm)"), Category("Display")> Public Overridable Property X() As Single
  <Browsable(True), DisplayName("Position Y (cm)"), Category("Display")> Public Overridable Property Y() As Single
  <Browsable(True), DisplayName("Position Z (cm)"), Category("Display")> Public Overridable Property Z() As Single

  'Link to the owner
  <Browsable(False)> Public Property Parent As Object

  'Minimal quality profile that should be set for this object
  <Browsable(False)> Public Property MinQualityProfile() As TQuality = TQuality.qLow

  Public Sub New()

  End Sub

  Public Sub New(ByVal vName As String)
    Name = vName
  End Sub

#Region "Impliment ICloneable"
  Public Overridable Function Clone() As Object Implements System.ICloneable.Clone
    Dim item As Object
    ' MemberwiseClone copies the fields shallowly, so Parent and Childs would still point at the
    ' source's objects. Replacing Childs on the next lines stops the copy and the source from
    ' sharing one list.
    Dim obj As TNullObject = MemberwiseClone()
    obj.TempGUID = System.Guid.NewGuid.ToString

    obj.Childs = New List(Of Object)
    For Each item In Me.Childs
      ' The call on an Object is late-bound, so each child must have a Clone member or this fails
      ' at runtime. Children that derive from TNullObject are deep-copied in turn.
      obj.Childs.Add(item.clone)
    Next

    Return obj
  End Function
#End Region

End Class
