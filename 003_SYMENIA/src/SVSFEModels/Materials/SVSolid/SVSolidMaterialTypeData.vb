' Serializable enumerations that choose how a solid material is modelled: the thaw-strain law, the
' pore-water pressure option, and the constitutive theory.
Namespace SVSFEModels.Materials.SVSolid

    <Serializable()>
    Public Enum THAWSTRAIN_CONSTITUTIVE
        LOGARITHMIC_FUNCTION
        POWER_FUNCTION
        DATA
    End Enum

    <Serializable()>
    Public Enum PWP_OPTION
        NONE
        DRAINED
        UNDRAINED
    End Enum

    ''' <summary>
    ''' Explicit values leave gaps and fix later members. NON_LINEAR_ELASTIC is 3. VON_MISES is 7,
    ''' and the next six count up to Hoek_Brown at 13. POWER_FUNCTION through SIMPLECONSOLIDATION
    ''' run 30 to 36, and PELTATRA through FROST_SALINE run 42 to 51. Inserting a member inside a
    ''' block renumbers every later member of that block.
    ''' </summary>
    <Serializable()>
    Public Enum MODEL_THEORY
        NONE
        LINEAR_ELASTIC
        ANISOTROPIC_LINEAR_ELASTIC
        NON_LINEAR_ELASTIC
        HYPERBOLIC = 5
        VON_MISES = 7
        DRUCKER_PRAGER
        MOHR_COULOMB
        CAM_CLAY
        Modified_CAM_CLAY
        Generalized_Hoek_Brown
        Hoek_Brown
        POWER_FUNCTION = 30
        LOG_FUNCTION
        WEIBULLFUNCTION
        EXTENDEDPOWERFUNCTION
        NE_GITIRANA
        NE_VU
        SIMPLECONSOLIDATION
        SolverResults_VoidRatiovsStress = 40
        PELTATRA = 42
        COMPRESSION
        ReboundData
        COMPRESSIONTHAWSTRAINDATA
        WEIBULL_THAWSTRAIN_FUNCTION
        POWER_THAWSTRAIN_FUNCTION
        LOG_THAWSTRAIN_FUNCTION
        EXTENDED_POWERTHAWSTRAIN_FUNCTION
        NONFROST_SVSOLID
        FROST_SALINE
    End Enum


End Namespace
