' An object supplies a Vector4d plane and Vector3d bounds, and it can split itself by a plane into
' further IBspObjects.
Imports SYMENIA.CalroTec.Geometry

Namespace CalroTec.Algorithms
Public Interface IBspObject

    Function GetPlane() As Vector4d
    Function GetBounds() As List(Of Vector3d)
    Function Split(plane As Vector4d) As List(Of IBspObject)

End Interface
End Namespace
