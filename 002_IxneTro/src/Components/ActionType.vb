''' <summary>
''' The LogType written with ValviNixInsertIntoLog for an action of no other kind.
''' </summary>
Public Enum ActionType
    Other = 0
End Enum
