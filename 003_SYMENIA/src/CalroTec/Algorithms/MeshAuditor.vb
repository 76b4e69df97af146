' Declares an enumeration of audit checks whose only member, Boundary, is zero.
Namespace CalroTec.Algorithms
Public Class MeshAuditor

        Enum Checks
            Boundary = 0
        End Enum

End Class
End Namespace
