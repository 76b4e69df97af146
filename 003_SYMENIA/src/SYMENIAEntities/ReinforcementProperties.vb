' Reinforcement settings: the sphere flags, a bond length with its percent flag, and a colour.
Namespace SYMENIAEntities
Public Structure ReinforcementProperties

    Public hasStartSphere As Boolean
    Public hasEndSphere As Boolean

    Public bondLengthAsPercent As Boolean
    Public bondLength As Double

    Public color As Drawing.Color

End Structure
End Namespace
