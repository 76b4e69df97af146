' Declares two serializable settings holders with default values. Each Settings object creates its
' own BatchAnalysisSettings instance, so analysis limits are never shared between Settings
' objects.
Namespace SOLROTOR
    <Serializable>
    Public Class Settings
        Public PolylineInterval As Double?
        Public MaxPolylineLength As Double = Double.MaxValue
        Public SmoothingIterations As Integer = 3
        Public AutoAdjustPolylines As Boolean = True
        Public SliceByColumns As Boolean = False
        Public NumSliceColumns As Integer = 180

        Public AnalysisSettings As New BatchAnalysisSettings

    End Class

    <Serializable>
    Public Class BatchAnalysisSettings
        Public LimitMaxSlipsToKeep As Boolean = True
        Public MaxSlipsToKeep As Integer = 3000
        Public KeepOnlyValidSlips As Boolean = True
    End Class

End Namespace
