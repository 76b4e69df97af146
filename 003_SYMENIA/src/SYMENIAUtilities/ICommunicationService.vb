' Declares a one-method interface that accepts a text message, and two integer enumerations:
' solver controller command codes and task status codes.
Namespace SYMENIAUtilities
Public Interface ICommunicationService
    Sub Message(ByVal text As String)
End Interface

''' <summary>
''' Single and batch variants sit on adjacent values, for example EVNERA_SINGLE 7 and EVNERA_BATCH
''' 8.
''' </summary>
Public Enum SVSOLVER_CONTROLLER_COMMAND
    NONE = 0
    SVCORE_SINGLE = 1
    SVCORE_BATCH = 2
    SVCOREFOS_SINGLE = 3
    SVCOREFOS_BATCH = 4
    FEHM_SINGLE = 5
    FEHM_BATCH = 6
    EVNERA_SINGLE = 7
    EVNERA_BATCH = 8
    SVCORE_MULTITASK = 9
    EVNERA_MULTITASK = 10
    EVNERA_RISKMAP = 11
    FLEXPDE_SINGLE = 12
    SVSEISMIC_BATCH = 13
    SVSEISMIC_SINGLE = 14
    MODEL_GROUP = 20
    PEST_BATCH = 30
End Enum

Public Enum SVSOLVER_TASK_STATUS
    NONE = 0
    IN_QUEUE = 1
    PROCESSING = 2
    SUCCESS = 3
    USER_PENDING = 4
    USER_STOPPED = 5
    ''' <summary>
    ''' TASK_ERROR stands at 99, apart from the consecutive codes 0 to 5.
    ''' </summary>
    TASK_ERROR = 99
End Enum
End Namespace
