' Enumerations naming the seismic time-integration method and whether a project is 2D or 3D.
Namespace SVSFEModels.SVSeismic.Model

    <Serializable()> Public Enum SEISMIC_ANALYSIS_METHOD
        NONE = 0
        NEWMARK = 1
        WILSON = 2
        HHT_ALPHA = 3
    End Enum


    ''' <summary>
    ''' No member is 0, so an unassigned variable of this type holds 0 and matches no name.
    ''' </summary>
    <Serializable()> Public Enum SEISMIC_PROJECT_TYPE
        SEISMIC2D = 1
        SEISMIC3D = 2
    End Enum

End Namespace
