Imports Engine.Types
Imports System.ComponentModel

''' <summary>
''' Motor whose MoveMode selects rotating, moving or scaling along Axis. The Browsable(False)
''' members are runtime and DMX state kept out of the property grid.
''' </summary>
Public Class TMotorObject
  Inherits TNullObject

  <Browsable(False)> _
  Public Property ObjectCount() As Integer

  'Current angle of the motor
  <Browsable(False)> _
  Public Property CurrentAngle() As Single

  'Function and speed channels of the rotor in DMX protocol
  <Browsable(False)> _
  Public Property FunctionChannel() As UInteger
  <Browsable(False)> _
  Public Property SpeedChannel() As UInteger

  'Mode of moving (rotation about the main axis, motion)
  Public Enum TMoveMode As Byte
    Rotate
    Move
    Scale
  End Enum
  <DisplayName("Moving mode"), Category("Mode")> _
  Public Property MoveMode() As TMoveMode = TMoveMode.Rotate

  'Auto rotation of the object
  <Category("Moving"), DisplayName("Auto rotation")> _
  Public Property AutoRotation() As Boolean = False

  'Object main axis
  <Category("Moving")> _
  Public Property Axis() As TAxis = TAxis.aY

  'Motor speed in degrees
  <Category("Moving"), DisplayName("Degree per second")> _
  Public Property DegreePerSecond() As Single = 0

  'Minimum speed in degree
  <Category("Moving"), DisplayName("Minimum degree per second")> _
  Public Property MinDegreePerSecond() As Single = 0

  'Maximum motion angle
  <Category("Moving"), DisplayName("Maximum moving angle")> _
  Public Property MaxAngle() As Single = 360

  'Minimum motion angle
  <Category("Moving"), DisplayName("Minimum moving angle")> _
  Public Property MinAngle() As Single = 0

  'Smooth moving
  <Category("Moving"), DisplayName("Smooth moving")> _
  Public Property Smooth() As Boolean = False

  'Swivel movement (can be moving to the left and to the right)
  <Category("Type"), DisplayName("Swivel moving")> _
  Public Property Swivel() As Boolean = False

  'Depend on the speed of the pump
  <Category("Type"), DisplayName("Depended on pump speed")> _
  Public Property DependOnPumpSpeed() As Boolean = False

  ' Is used weighted movement
  <Category("Special Effects"), DisplayName("Weighted movement")> _
  Public Property WeightedMovement() As Boolean = False
  <Category("Special Effects"), DisplayName("Movement weight (kg)")> _
  Public Property MovementWeight() As Single = 1

#Region "ICloneable Members"

  ''' <summary>
  ''' Hides the base Clone instead of overriding it, so TempGUID is not renewed here. Children are
  ''' cloned late-bound into a new list.
  ''' </summary>
  Public Overloads Function Clone() As Object
    Dim item As Object
    Dim obj As TMotorObject = MemberwiseClone()

    obj.Childs = New List(Of Object)
    For Each item In Me.Childs
      obj.Childs.Add(item.clone)
    Next

    Return obj
  End Function

#End Region

  Public Sub New()
    ObjectType = TObjectType.MotorObject
    Name = "Motor"
  End Sub

  Public Overrides Function ToString() As String
    ' Writes the default back into Name, so displaying the object changes it. VB treats Nothing
    ' = "" as True, so a Nothing name is also reset.
    If Name = "" Then Name = "Motor"
    Return Name
  End Function

End Class
