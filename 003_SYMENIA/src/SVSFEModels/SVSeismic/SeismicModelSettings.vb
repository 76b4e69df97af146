' Extends the solid model settings with one serializable flag for seismic models,
' UseRelativeDisplacement, which is False until set.
Namespace SVSFEModels.SVSeismic
    <Serializable()>
    Public Class SeismicModelSettings
        Inherits SVSolid.SolidModelSettings
        Private _useRelativeDisplacement As Boolean = False

        Public Property UseRelativeDisplacement() As Boolean
            Get
                Return _useRelativeDisplacement
            End Get
            Set(ByVal value As Boolean)
                _useRelativeDisplacement = value
            End Set
        End Property

    End Class
End Namespace
