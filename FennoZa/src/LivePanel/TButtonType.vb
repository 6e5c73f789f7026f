Namespace LivePanel
''' <summary>
''' Values are implicit from 0 in declaration order, so inserting a member renumbers the ones after
''' it.
''' </summary>
Public Enum TButtonType

  'Up-Down
  Switch

  'Momentary
  Flash

  'Down and Up on next Click
  Latch

End Enum
End Namespace
