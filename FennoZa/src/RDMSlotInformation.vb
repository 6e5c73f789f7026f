''' <summary>
''' Holds one DMX slot's ID, label, type, description and value; Clone returns a shallow
''' member-by-member copy.
''' </summary>
Public Class RDMSlotInformation
    Public Property SlotID As Integer
    Public Property SlotLabelID As RDMDefines.SLOT_ID_DEFINITIONS
    Public Property SlotType As RDMDefines.SLOT_INFO_DEFINES
    Public Property SlotDescription As String
    Public Property SlotValue As Byte
    Public Function Clone() As Object
        Dim r As RDMSlotInformation = Me.MemberwiseClone
        Return r
    End Function
End Class
