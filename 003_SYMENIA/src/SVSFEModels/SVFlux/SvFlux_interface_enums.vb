' Enumerations for the surface suction correction option and the surface correction method, each
' with explicit integer values.
Namespace SVSFEModels.SVFlux

    <Serializable()>
    Public Enum SurfSuctionCorrectionOption
        SurfSuctionFactor = 0
        ResidualSuctionFactor = 1
    End Enum


    <Serializable()>
    Public Enum SurfRHsCorrectMethod
        None = 0
        MaxGradient = 1
        SurfSuctionCorrection = 2           'SVFLUX will auto compute the surface suction
        ''' <summary>
        ''' Its value 3 is the sum of MaxGradient (1) and SurfSuctionCorrection (2), the two single
        ''' methods it names together.
        ''' </summary>
        MaxGradient_and_SurfSuctionCorrection = 3
    End Enum

End Namespace
