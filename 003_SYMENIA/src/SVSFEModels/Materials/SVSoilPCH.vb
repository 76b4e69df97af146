' Serializable material options with pinned values: whether to write an equation or data, the axis
' scale, and which quantity supplies the void ratio input.
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Namespace SVSFEModels.Materials

<Serializable()>
Public Enum WRITEOPTION
    EQUATION = 0
    DATA = 1
End Enum

<Serializable()>
Public Enum SCALEOPTION
    Arithmetic = 0
    LogLinear = 1
    LogLog = 2
    LinearLog = 3
End Enum

<Serializable()>
Public Enum VOID_RATIO_OPTION
    VOID_RATIO = 0
    BULK_DENSITY = 1
    SOLID_CONTENT_PERCENT = 2
    SAT_VWC = 3
End Enum

End Namespace
