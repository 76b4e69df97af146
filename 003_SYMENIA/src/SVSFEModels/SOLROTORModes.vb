' Analysis mode options, counted in declaration order, so None is 0 and Child is 3.
Namespace SVSFEModels
<Serializable()> Public Enum SOLROTORModes

    None
    TwoDimensional
    ThreeDimensional
    Child

End Enum
End Namespace
