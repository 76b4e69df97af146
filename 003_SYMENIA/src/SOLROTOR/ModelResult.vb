' Holds a child run's status together with its MinFos and MinP values as Single.
Namespace SOLROTOR
Public Structure ModelResult
    Public Status As ChildResultStatus
    Public MinFos As Single
    Public MinP As Single
End Structure
End Namespace
