' Serializable wedge orientation: dip, dip direction, a Vector3d reference point and a show flag.
Imports SYMENIA.CalroTec.Geometry
Namespace SYMENIAEntities
<Serializable()> Public Structure ConstituentWedge
    Public dip As Double
    Public dipDirection As Double
    Public referencePoint As Vector3d
    Public show As Boolean
End Structure
End Namespace
