' Builds a fresh mesh data source on the model and fills it from the result .dat file named by the
' model's output setting, reporting each failure as a text line. It first checks that the output
' folder and the file exist, then copies the file to a sibling named with "1" appended. It reads
' that copy, initializes every layer and computes the custom variables. The Finally block deletes
' the copy on every exit once its name has been set.
Imports SYMENIA.Model
Imports SYMENIA.SVSBEMesh
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.SYMENIAUtilities

Namespace SVSBEMesh
Public Class BEMeshDataFileLoaderSSR

    ''' <summary>
    ''' Returns True only when the copy was read. Messages are added only when aryMessages is
    ''' supplied, each prefixed with the project ID and model ID.
    ''' </summary>
    Public Shared Function initializeAcuMeshSourceSSR(ByRef objSYMENIAModel As LanroRenModel, Optional aProjectID As String = "", Optional aryMessages As ArrayList = Nothing) As Boolean
        Dim meshLoader = New BEMeshDataFileLoader(objSYMENIAModel)
        ' The model's previous data source is replaced before any check runs, so even an early
        ' False return leaves this new, empty source in place.
        objSYMENIAModel.svBEModelDataSource = New SYMENIAAcuMeshDataSource
        objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource = New SVSBEMeshDataSource
        objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.modelID = objSYMENIAModel.svFEModelDataSource.ModelID


        Dim acuMeshOutputFileFullXDMF As String = ""
        Dim cloneOfAcuMeshOutputFileFullXDMF As String = ""

        Dim outputFolder = objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.Get_OutputFolderPath()
        If System.IO.Directory.Exists(outputFolder) = False Then
            If aryMessages IsNot Nothing Then
                aryMessages.Add(aProjectID + " : " + objSYMENIAModel.svFEModelDataSource.ModelID + ": failed: output folder not found.")
            End If
            Return False
        End If
        Dim outSetting = objSYMENIAModel.svFEModelDataSource.OutputSettings.Get_AcuMeshRecord()
        If outSetting IsNot Nothing Then
            ' The path is joined by plain concatenation, so the folder path must end with a
            ' separator: "out\" with title "run" gives "out\run.dat".
            acuMeshOutputFileFullXDMF = outputFolder + outSetting.Title + ".dat"
        End If
        ' A null setting leaves the path empty, so this one test covers both a missing setting and
        ' a missing file.
        If outSetting Is Nothing OrElse System.IO.File.Exists(acuMeshOutputFileFullXDMF) = False Then
            If aryMessages IsNot Nothing Then
                aryMessages.Add(aProjectID + " : " + objSYMENIAModel.svFEModelDataSource.ModelID + ": failed: Results .dat file not found.")
            End If

            Return False
        End If

        Try
            If acuMeshOutputFileFullXDMF <> "" Then

                ' The clone name is set before copying, so Finally still deletes it if the copy
                ' throws partway.
                cloneOfAcuMeshOutputFileFullXDMF = acuMeshOutputFileFullXDMF + "1"
                System.IO.File.Copy(acuMeshOutputFileFullXDMF, cloneOfAcuMeshOutputFileFullXDMF, True)
                If New IO.FileInfo(cloneOfAcuMeshOutputFileFullXDMF).Exists AndAlso meshLoader.ReadDataFile(objSYMENIAModel.svFEModelDataSource, cloneOfAcuMeshOutputFileFullXDMF, objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.CustomVariableNames, False, False) Then

                    Dim currentTimeStepIndex As Integer = -1
                    ' This file name points at the clone, which Finally deletes before the caller
                    ' regains control.
                    objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.FileFullName = cloneOfAcuMeshOutputFileFullXDMF
                    objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.InitializeEachLayer(objSYMENIAModel.svFEModelDataSource, objSYMENIAModel.viewTemplate)
                    objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource.UpdateAndCalculateCustomVariables(objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType,
                            objSYMENIAModel.svFEModelDataSource.HasLargeStrain(),
                            objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.ModelSettings(objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.UnitType),
                            objSYMENIAModel.svFEModelDataSource.HasTotalStressAnalysis(), objSYMENIAModel.svFEModelDataSource.HasCentrifugeAnalysis(), objSYMENIAModel.svFEModelDataSource.FEAStates,
                            currentTimeStepIndex, False)
                    ' A missing totd variable only adds a message; the load still counts as
                    ' successful and returns True.
                    If SYMENIAGraphRoutines.Check_SRFVSMTD_FromDAT_vIndex(objSYMENIAModel) = -1 Then
                        If aryMessages IsNot Nothing Then aryMessages.Add(aProjectID + " : " + objSYMENIAModel.svFEModelDataSource.ModelID + ": failed: " + acuMeshOutputFileFullXDMF + " doesn't contain variable totd")
                    End If


                    Return True
                Else
                    If aryMessages IsNot Nothing Then
                        aryMessages.Add(aProjectID + " : " + objSYMENIAModel.svFEModelDataSource.ModelID + ": failed: Error reading data file!")
                    End If

                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            If aryMessages IsNot Nothing Then aryMessages.Add(aProjectID + " : " + objSYMENIAModel.svFEModelDataSource.ModelID + ": failed: Error reading data file: " + ex.Message)
            ' Only the exception path clears the data source. The other False returns leave the
            ' half-built source attached to the model.
            objSYMENIAModel.svBEModelDataSource.svBEMeshDataSource = Nothing
            Return False
        Finally
            If cloneOfAcuMeshOutputFileFullXDMF <> "" Then
                System.IO.File.Delete(cloneOfAcuMeshOutputFileFullXDMF)
            End If
        End Try
    End Function


End Class
End Namespace
