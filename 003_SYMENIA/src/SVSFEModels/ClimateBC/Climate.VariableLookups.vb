' Answers yes/no questions about named climate variables by scanning the shared EBCVariableList
' and returning one boolean flag of the first entry whose name matches. Every lookup repeats the
' same linear scan, so duplicate names resolve to the earliest entry.
Imports SYMENIA.SVSFEModels.BGCModel

Namespace SVSFEModels.ClimateBC
    Partial Public Class Climate
        Public Shared Function GetEBCVariableEvaporation(ByVal strVariableName As String) As Boolean
            For Each Variable As EBC_VARIABLE In EBCVariableList
                ' Lowering both sides makes the match case-insensitive, so "Tave" matches "TAVE".
                ' A Nothing argument throws here once the list has any entry.
                If Variable.Variable.ToLower = strVariableName.ToLower Then
                    Return Variable.Evaporation
                End If
            Next
            ' An unknown name also yields False, so callers cannot tell it apart from a variable
            ' whose flag is off.
            Return False
        End Function
        Public Shared Function GetEBCVariablePrecipitation(ByVal strVariableName As String) As Boolean
            For Each Variable As EBC_VARIABLE In EBCVariableList
                If Variable.Variable.ToLower = strVariableName.ToLower Then
                    ' This lookup returns the entry's FBC flag.
                    Return Variable.FBC
                End If
            Next
            Return False
        End Function
        Public Shared Function GetEBCVariablePotential(ByVal strVariableName As String) As Boolean
            For Each Variable As EBC_VARIABLE In EBCVariableList
                If Variable.Variable.ToLower = strVariableName.ToLower Then
                    Return Variable.Potential
                End If
            Next
            Return False
        End Function
        Public Shared Function GetEBCVariableEvapotranspiration(ByVal strVariableName As String) As Boolean
            For Each Variable As EBC_VARIABLE In EBCVariableList
                If Variable.Variable.ToLower = strVariableName.ToLower Then
                    Return Variable.Evapotranspiration
                End If
            Next
            Return False
        End Function
        Public Shared Function GetEBCVariableSVCoreVar(ByVal strVariableName As String) As Boolean
            For Each Variable As EBC_VARIABLE In EBCVariableList
                If Variable.Variable.ToLower = strVariableName.ToLower Then
                    Return Variable.SVCoreVar
                End If
            Next
            Return False
        End Function
    End Class

End Namespace
