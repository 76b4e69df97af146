' The outcome of a child run, pinned to 0 through 3 so that stored numbers stay fixed.
Namespace SOLROTOR
Public Enum ChildResultStatus
    Fail = 0
    NotSolrotor = 1
    NoValidSlips = 2
    Success = 3
End Enum
End Namespace
