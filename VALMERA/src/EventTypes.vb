''' <summary>
''' Event type of a day plan item (TDayplanItem.EventType), with the roles of FennoZa's
''' TDayplanEventTypes: a show (sequence or WDS file) or the "all off" event.
''' </summary>
Public Enum EventTypes As Integer
    none = FennoZa.TDayplanEventTypes.etNone
    Sequence = FennoZa.TDayplanEventTypes.etSequence
    [of] = FennoZa.TDayplanEventTypes.etEndAll
End Enum

''' <summary>
''' Kind of a day plan item as the week planner draws it: an effect (a show) or the "all off"
''' event; the same values as EventTypes.
''' </summary>
Public Enum TDayplanItemType As Integer
    None = FennoZa.TDayplanEventTypes.etNone
    Effect = FennoZa.TDayplanEventTypes.etSequence
    AllOff = FennoZa.TDayplanEventTypes.etEndAll
End Enum
