Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSFEModels.EvneRa.Common.Constant

Imports SYMENIA.CalroTec

Namespace SOLROTOR
''' <summary>
''' Serializable because ds.SolrotorChildInfo is stored with the child model, and the change watcher
''' reads its Dirty value back.
''' </summary>
<Serializable()>
Public Class ChildInfo
    Public Plane As Geometry.Plane3d
    Public SlipEntity As SlipPlane
    Public Point2d As Geometry.Vector2d
    Public RotationOrigin As Geometry.Vector2d = Nothing
    Public Dirty As Boolean = False
    Public RotationIndex As Integer = 0
    Public SlopeDirection As SLOPE_DIRECTION?
End Class
End Namespace
