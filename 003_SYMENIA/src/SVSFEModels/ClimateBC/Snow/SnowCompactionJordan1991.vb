' Holds no settings, so copying only rejects a null source, Validate always passes, and unit
' conversion has nothing to rescale.
Namespace SVSFEModels.ClimateBC.Snow
    ''' <summary>
    ''' A snow compaction approach from Jordan(1991) and Anderson(1976)
    ''' </summary>
    <Serializable()> Public Class SnowCompactionJordan1991
        Public Sub New()
        End Sub
        Public Sub New(ByVal obj As SnowCompactionJordan1991)
            If obj Is Nothing Then Throw New ArgumentNullException
        End Sub
        Public Function Validate(ByVal climateBC As Climate.CBC) As Boolean
            Return True
        End Function
        Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
            If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then

            End If
        End Sub
    End Class
End Namespace
