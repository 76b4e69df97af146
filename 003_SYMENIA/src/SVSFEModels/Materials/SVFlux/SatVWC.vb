' Maps each way of supplying the saturated volumetric water content to a display title and back,
' and builds the list of ways offered for a given material and system. GetSatVWCOptions labels
' every option through GetVWCSATMethodTitle, and GetVWCSATMethod reverses that mapping. The two
' Select blocks must therefore list identical title strings, or a title chosen by the user will
' not round-trip to its method.
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SYMENIAUtilities
Namespace SVSFEModels.Materials.SVFlux
    <Serializable()>
    Public Class SatVWC

        <Serializable()>
        Public Enum SEEP_SATURATED_VWC_METHOD
            ''' <summary>
            ''' Members carry explicit, non-contiguous values, while the lookups below match on
            ''' member names rather than numbers.
            ''' </summary>
            Constant = 0
            GRID = 5
            Expression = 7
            TRANSFER_FILE = 21
            TABLE_FILE = 22
            ABSOLUTEPATH_TRN = 26
            ABSOLUTEPATH_TBL = 27
        End Enum

        ''' <summary>
        ''' Constant comes first for every material type. A SATURATED material also gets GRID, but
        ''' only in two- or three-dimensional systems, and then the two absolute-path file methods.
        ''' Expression, TRANSFER_FILE and TABLE_FILE are never offered here. For example, a
        ''' SATURATED material in a system of any other type gets Constant, ABSOLUTEPATH_TRN and
        ''' ABSOLUTEPATH_TBL, in that order.
        ''' </summary>
        Public Shared Function GetSatVWCOptions(svDataSource As SYMENIAFrontEndModelSource, theMaterialType As SEEP_MATERIAL_TYPE) As SVOptions(Of SEEP_SATURATED_VWC_METHOD)

            Dim theOptions As New SVOptions(Of SEEP_SATURATED_VWC_METHOD)

            theOptions.Add(SEEP_SATURATED_VWC_METHOD.Constant, SatVWC.GetVWCSATMethodTitle(SEEP_SATURATED_VWC_METHOD.Constant))

            If (theMaterialType = SEEP_MATERIAL_TYPE.SATURATED) Then
                If (svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION OrElse
                svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION) Then
                    theOptions.Add(SEEP_SATURATED_VWC_METHOD.GRID, SatVWC.GetVWCSATMethodTitle(SEEP_SATURATED_VWC_METHOD.GRID))
                End If

                theOptions.Add(SEEP_SATURATED_VWC_METHOD.ABSOLUTEPATH_TRN, SatVWC.GetVWCSATMethodTitle(SEEP_SATURATED_VWC_METHOD.ABSOLUTEPATH_TRN))
                theOptions.Add(SEEP_SATURATED_VWC_METHOD.ABSOLUTEPATH_TBL, SatVWC.GetVWCSATMethodTitle(SEEP_SATURATED_VWC_METHOD.ABSOLUTEPATH_TBL))

            End If

            Return theOptions

        End Function


        ''' <summary>
        ''' A value with no matching Case yields an empty string, which GetVWCSATMethod then turns
        ''' into Constant.
        ''' </summary>
        Public Shared ReadOnly Property GetVWCSATMethodTitle(ByVal VWCSATMethod As SEEP_SATURATED_VWC_METHOD) As String
            Get

                Select Case (VWCSATMethod)

                    Case SEEP_SATURATED_VWC_METHOD.Constant
                        Return "Constant"
                    Case SEEP_SATURATED_VWC_METHOD.Expression
                        Return "Expression"
                    Case SEEP_SATURATED_VWC_METHOD.GRID
                        Return "Grid"
                    Case SEEP_SATURATED_VWC_METHOD.TABLE_FILE
                        Return "Table(.TBL) File"
                    Case SEEP_SATURATED_VWC_METHOD.TRANSFER_FILE
                        Return "Transfer(.TRN) File"
                    Case SEEP_SATURATED_VWC_METHOD.ABSOLUTEPATH_TRN
                        Return "Absolute Path Transfer(.TRN) File"
                    Case SEEP_SATURATED_VWC_METHOD.ABSOLUTEPATH_TBL
                        Return "Absolute Path Table(.TBL) File"
                    Case Else
                        Return ""

                End Select

            End Get

        End Property


        ''' <summary>
        ''' Only an exact match on one of the titles above selects a method.
        ''' </summary>
        Public Shared ReadOnly Property GetVWCSATMethod(ByVal VWCSATMethodString As String) As SEEP_SATURATED_VWC_METHOD
            Get
                Select Case (VWCSATMethodString)

                    Case "Constant"
                        Return SEEP_SATURATED_VWC_METHOD.Constant
                    Case "Expression"
                        Return SEEP_SATURATED_VWC_METHOD.Expression
                    Case "Grid"
                        Return SEEP_SATURATED_VWC_METHOD.GRID
                    Case "Table(.TBL) File"
                        Return SEEP_SATURATED_VWC_METHOD.TABLE_FILE
                    Case "Transfer(.TRN) File"
                        Return SEEP_SATURATED_VWC_METHOD.TRANSFER_FILE
                    Case "Absolute Path Transfer(.TRN) File"
                        Return SEEP_SATURATED_VWC_METHOD.ABSOLUTEPATH_TRN
                    Case "Absolute Path Table(.TBL) File"
                        Return SEEP_SATURATED_VWC_METHOD.ABSOLUTEPATH_TBL
                    ' Any unmatched text, including an empty string, falls back to Constant
                    ' without raising an error.
                    Case Else
                        Return SEEP_SATURATED_VWC_METHOD.Constant
                End Select

            End Get

        End Property


    End Class


End Namespace
