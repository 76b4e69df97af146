' Holds shared helpers for material and project handling. InitSoil resets the settings objects on
' a front-end model source for the chosen product. GetProjectName reads one project's name through
' the database controller singleton. setNewFormLocation computes where a new form should sit next
' to a base form. EncryptString and DecryptString send text through the license manager's
' LegacyEncryptKeyLegible routine or return it unchanged, depending on a project level string. The
' methods share no state, and each works only on its arguments and the controller.
Imports SYMENIA.RenleLor5
Imports SYMENIA.SVSFEModels.SVFlux
Imports SYMENIA.SVSFEModels.SVSolid
Imports SYMENIA.SVSFEModels.SVAirFlow
Imports SYMENIA.SVSFEModels.SVHeat
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.ChemFlux

Namespace SVSFEModels.Materials

    Public Class MaterialInterface
        ''' <summary>
        ''' Only members of svDataSource.GlobalModelSettings are replaced; the svDataSource
        ''' reference itself is never reassigned. Each branch assigns new objects, so settings, CBC
        ''' entries or thresholds held before the call are discarded for the products listed.
        ''' </summary>
        Public Shared Sub InitSoil(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE, ByRef svDataSource As SYMENIAFrontEndModelSource)
            Select Case softwareID
                Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
                    svDataSource.GlobalModelSettings.FluxModelSettings = New SVSFEModels.SVFlux.SVFluxModelSettings
                    ' SVFLUX, SVAIRFLOW and SVHEAT get a fresh CBC list. CHEMFLUX and SVSOLID do
                    ' not touch it, so any CBC list they already had survives the call.
                    svDataSource.GlobalModelSettings.CBCList = New ArrayList
                    svDataSource.GlobalModelSettings.ThreshholdVariableList = New ArrayList
                    ' PEST settings are reset only in the SVFLUX branch.
                    svDataSource.GlobalModelSettings.PESTModelSettings = New SVSPESTModuleSettings
                Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
                    svDataSource.GlobalModelSettings.ChemModelSettings = New SYMENIA.SVSFEModels.ChemFlux.ChemModelSettings
                    svDataSource.GlobalModelSettings.ThreshholdVariableList = New ArrayList
                Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
                    svDataSource.GlobalModelSettings.AirFlowModelSettings = New SYMENIA.SVSFEModels.SVAirFlow.AirFlowModelSettings
                    svDataSource.GlobalModelSettings.CBCList = New ArrayList
                    svDataSource.GlobalModelSettings.ThreshholdVariableList = New ArrayList
                Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
                    svDataSource.GlobalModelSettings.HeatModelSettings = New SYMENIA.SVSFEModels.SVHeat.HeatModelSettings
                    svDataSource.GlobalModelSettings.CBCList = New ArrayList
                    svDataSource.GlobalModelSettings.ThreshholdVariableList = New ArrayList
                Case GlobalSettings.SYMENIA_SOFTWARE.SVSOLID
                    svDataSource.GlobalModelSettings.SolidModelSettings = New SYMENIA.SVSFEModels.SVSolid.SolidModelSettings
                    ' Only SVSOLID replaces the Skempton function info.
                    svDataSource.GlobalModelSettings.SkemptionFunctionInfo = New SkemptonFunctions
                    svDataSource.GlobalModelSettings.ThreshholdVariableList = New ArrayList
                ' EVNERA replaces only its analysis settings. The threshold variable list is
                ' kept.
                Case GlobalSettings.SYMENIA_SOFTWARE.EVNERA
                    svDataSource.GlobalModelSettings.SlopeAnalysisSettings = New EvneRa.Common.AnalysisSettings
                ' ACUMESH, ACUMESH_BACKEND and LANROREN are accepted but need no settings. They
                ' end up here instead of in the error branch and change nothing.
                Case GlobalSettings.SYMENIA_SOFTWARE.ACUMESH
                Case GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND
                Case GlobalSettings.SYMENIA_SOFTWARE.LANROREN
                Case Else

                    ' Any unlisted ID shows a translated error box and returns without modifying
                    ' svDataSource.
                    MessageBox.Show(GlobalSettings.Language.Translate("WrongSoftwareID"), GlobalSettings.Language.Translate("SVSFEModelSettings_New"), _
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
            End Select
        End Sub


        ''' <summary>
        ''' Returns the Project_Name of the first row from GetOneProject, or "" when no row comes
        ''' back. A project with an empty name gives the same result as a missing one.
        ''' </summary>
        Public Shared Function GetProjectName(ByVal Soil_GUID As System.Guid) As String
            Dim rtnStr As String

            Dim soil_table As DataTable = RenleLor5.DBController.Instance.GetOneProject(Soil_GUID)
            If soil_table.Rows.Count > 0 Then
                ' ToString on a DBNull cell yields an empty string, so a null name also returns
                ' "".
                rtnStr = soil_table.Rows(0).Item("Project_Name").ToString
            Else
                rtnStr = ""
            End If

            Return rtnStr
        End Function

        ''' <summary>
        ''' Builds a point from baseform's top-left corner with a 10-pixel gap. Left placements
        ''' subtract newform's width and top placements subtract newform's height, so the new form
        ''' ends up next to the base. The center cases reuse baseform's X, and MiddleCenter returns
        ''' baseform's location unchanged. Example: a base at (100,200) sized 300x150 and a new form
        ''' 200 wide, with BottomLeft, gives (100-200-10, 200+150+10) = (-110, 360).
        ''' </summary>
        Private Shared Function setNewFormLocation(ByVal baseform As Form, ByVal newform As Form, ByVal align As ContentAlignment) As Point
            Dim rtnPoint As New Point
            If baseform Is Nothing Then
                ' A missing form gives (0,0). An alignment not handled by the Select gives the
                ' same result.
                Return rtnPoint
            End If

            If newform Is Nothing Then
                Return rtnPoint
            End If

            Dim oldLocation = baseform.Location

            Select Case align
                Case ContentAlignment.BottomCenter
                    rtnPoint = New Point(oldLocation.X, oldLocation.Y + baseform.Height + 10)

                Case ContentAlignment.BottomLeft
                    rtnPoint = New Point(oldLocation.X - newform.Width - 10, oldLocation.Y + baseform.Height + 10)

                Case ContentAlignment.BottomRight
                    rtnPoint = New Point(oldLocation.X + baseform.Width + 10, oldLocation.Y + baseform.Height + 10)

                Case ContentAlignment.MiddleCenter
                    rtnPoint = New Point(oldLocation.X, oldLocation.Y)

                Case ContentAlignment.MiddleRight
                    rtnPoint = New Point(oldLocation.X + baseform.Width + 10, oldLocation.Y)

                Case ContentAlignment.MiddleLeft
                    rtnPoint = New Point(oldLocation.X - newform.Width - 10, oldLocation.Y)

                Case ContentAlignment.TopCenter
                    rtnPoint = New Point(oldLocation.X, oldLocation.Y - newform.Height - 10)

                Case ContentAlignment.TopLeft
                    rtnPoint = New Point(oldLocation.X - newform.Width - 10, oldLocation.Y - newform.Height - 10)

                Case ContentAlignment.TopRight
                    rtnPoint = New Point(oldLocation.X + baseform.Width + 10, oldLocation.Y - newform.Height - 10)

            End Select

            Return rtnPoint

        End Function

        ''' <summary>
        ''' Differs from EncryptString only in passing False as the second argument. A "2" anywhere
        ''' in the level is tested before a "3", so a level containing both digits uses mode 2.
        ''' </summary>
        Public Shared Function DecryptString(ByVal str As String, ByVal projectLevel As String) As String
            Dim returnStr As String
            ' The length test runs before the digit tests, so a one-character level such as "2"
            ' returns str as-is.
            If projectLevel Is Nothing OrElse projectLevel = "" OrElse projectLevel.Length < 2 Then
                returnStr = str
            Else
                If projectLevel.Contains("2") Then
                    returnStr = SYMENIAAuthorization.LicenseManager.LegacyEncryptKeyLegible(str, False, 2)
                ElseIf projectLevel.Contains("3") Then
                    returnStr = SYMENIAAuthorization.LicenseManager.LegacyEncryptKeyLegible(str, False, 3)
                Else
                    returnStr = str
                End If
            End If
            Return returnStr
        End Function

        ''' <summary>
        ''' Uses the same level rules as DecryptString, with True as the flag. Example: "v3" selects
        ''' mode 3, "v2" or "23" selects mode 2, and "v1" or Nothing returns str unchanged.
        ''' </summary>
        Public Shared Function EncryptString(ByVal str As String, ByVal projectLevel As String) As String
            Dim returnStr As String
            If projectLevel Is Nothing OrElse projectLevel = "" OrElse projectLevel.Length < 2 Then
                returnStr = str
            Else
                If projectLevel.Contains("2") Then
                    returnStr = SYMENIAAuthorization.LicenseManager.LegacyEncryptKeyLegible(str, True, 2)
                ElseIf projectLevel.Contains("3") Then
                    returnStr = SYMENIAAuthorization.LicenseManager.LegacyEncryptKeyLegible(str, True, 3)
                Else
                    returnStr = str
                End If
            End If
            Return returnStr
        End Function


    End Class

End Namespace
