' Loads soil materials from files and saves them back, and runs material fitting and estimation on
' one soil for a model. A read initialises the soil's SVFlux settings before returning it. A save
' gives a soil without a valid ID a random index, then hashes and writes it to a file named after
' its SoilID. The fitting methods change the passed soil in place and collect the shared
' MaterialFittingAndEstimation.ErrorMsg into a message box. UpdateModelMaterialList then swaps the
' result into the model's soil list by SoilIndex.
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.GeneralDEF
Imports SYMENIA.Model
Imports SYMENIA.SVSFEModels

Namespace SYMENIAUtilities
Public Class SYMENIAMaterialSolver

    ''' <summary>
    ''' Returns Nothing when the file is missing, when the read leaves no OneMaterial, or on any
    ''' exception.
    ''' </summary>
    Public Shared Function ReadXMLToSoil(FilePath As String) As OneSoil
        Try
            If IO.File.Exists(FilePath) Then
                Dim oSVMaterial As New LanroRenMaterial
                oSVMaterial.Read(FilePath)
                If oSVMaterial IsNot Nothing AndAlso oSVMaterial.OneMaterial IsNot Nothing Then
                    With oSVMaterial
                        UpdateUnsavedSoilProperties(.OneMaterial)
                    End With

                    Return oSVMaterial.OneMaterial
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves to path\SoilID.symenia, creating the folder and replacing any existing file. Any
    ''' exception returns False.
    ''' </summary>
    Public Shared Function WriteOneSoilToXML(oneSoil As OneSoil, path As String) As Boolean
        If oneSoil Is Nothing Then Return False
        If path.Trim = "" Then Return False
        Try
            Dim oSVMaterial As New LanroRenMaterial
            If Not oneSoil.IsValidID Then
                'New assignment of MaterialIndex = Hash could lead to problems in different places. Currently during solver execute, PRINOTEC executable
                ' reports back materials strengths with the MateridIndex (but not with SoilID as this field is not used in PRINOTEC at all). 
                ' Therefore the solution is to assign the MaterialIndex with a random number in case a valid index cannot be provided. [In the future, the PRINOTEC 
                ' executable could set the correct index of the material used in solver and report back to autostrength so that the random index could be removed.]
                Randomize()
                ' Rnd() lies in [0, 1), so Int(100000 * Rnd()) + 1 gives an index from 1 to
                ' 100000.
                oneSoil.SoilIndex = CInt(Int((100000 * Rnd()) + 1))
            End If

            oSVMaterial.OneMaterial = oneSoil
            ' The hash is generated after the soil is attached and any new index is set.
            oSVMaterial.GenerateMaterialHASH()

            If Not IO.Directory.Exists(path) Then IO.Directory.CreateDirectory(path)
            Dim materialFile As String = path & "\" & oneSoil.SoilID & ".symenia"
            ' The old file is deleted first, and success is judged only by whether the file exists
            ' after Write.
            If IO.File.Exists(materialFile) Then IO.File.Delete(materialFile)
            oSVMaterial.Write(materialFile)
            Return IO.File.Exists(materialFile)

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The fit runs in place, and the same soil object is returned whether it succeeded, failed or
    ''' threw, since exceptions are swallowed. ShowMsg False hides only the collected messages; a
    ''' failed fit still shows a box.
    ''' </summary>
    Public Shared Function ExecuteMaterialSolver(theModel As LanroRenModel,
                                                 oneSoil As OneSoil, ByVal method As FITTING_ESTIMATION_NAME,
                                                 Optional ShowMsg As Boolean = True) As OneSoil
        If oneSoil Is Nothing Then Return Nothing
        If theModel Is Nothing Then Return Nothing
        Dim errorMsg As String = ""
        Try
            If MaterialFittingAndEstimation.MaterialDataStructureIO.ExecuateFittingEstimationFunction(theModel, oneSoil, method) <> True Then
                errorMsg = "Material Fitting is failsed." & vbCrLf
            End If
            If ShowMsg = True AndAlso MaterialFittingAndEstimation.ErrorMsg IsNot Nothing Then
                For Each msg As String In MaterialFittingAndEstimation.ErrorMsg
                    errorMsg = errorMsg & msg & vbCrLf
                Next
            End If
            If errorMsg <> "" Then
                MessageBox.Show(errorMsg, "Material Fit", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch ex As Exception

        End Try
        Return oneSoil
    End Function


    ''' <summary>
    ''' method is a "|"-separated list of integer fit codes, run in order on the same soil. For
    ''' example, "3|5" runs fit 3 and then fit 5. Errors are shown and appended line by line to
    ''' ErrMsg, which is created if Nothing.
    ''' </summary>
    Public Shared Function ExecuteMaterialSolverBatchRun(theModel As LanroRenModel,
                                                         oneSoil As OneSoil, ByVal method As String,
                                                         ByRef ErrMsg As List(Of String)) As OneSoil

        If oneSoil Is Nothing Then Return Nothing
        If theModel Is Nothing Then Return Nothing
        Dim theFit As FITTING_ESTIMATION_NAME = FITTING_ESTIMATION_NAME.NONE
        Dim errorMsg As String = ""
        Try
            Dim sList() As String = method.Split(CChar("|"))
            If sList.Length = 1 Then
                ' An empty or non-numeric code makes CInt throw, and the catch returns the soil as
                ' the fits left it.
                theFit = CType(CInt(sList(0)), FITTING_ESTIMATION_NAME)
                If MaterialFittingAndEstimation.MaterialDataStructureIO.ExecuateFittingEstimationFunction(theModel, oneSoil, theFit) <> True Then
                    errorMsg = "Material Fitting is failsed." & vbCrLf
                End If
            ElseIf sList.Length > 1 Then
                ' Messages present after each fit are gathered, and the shared list is then
                ' replaced with all of them, so the report below covers every fit.
                Dim tempStr As New List(Of String)
                For kk As Integer = 0 To sList.Length - 1
                    theFit = CType(CInt(sList(kk)), FITTING_ESTIMATION_NAME)
                    If MaterialFittingAndEstimation.MaterialDataStructureIO.ExecuateFittingEstimationFunction(theModel, oneSoil, theFit) <> True Then
                        ' The failing fit's integer code is appended, e.g. "...failsed.5".
                        errorMsg = errorMsg & "Material Fitting is failsed." & CInt(theFit) & vbCrLf
                    End If
                    tempStr.AddRange(MaterialFittingAndEstimation.ErrorMsg)
                Next
                MaterialFittingAndEstimation.ErrorMsg.Clear()
                MaterialFittingAndEstimation.ErrorMsg.AddRange(tempStr)
            End If

            If MaterialFittingAndEstimation.ErrorMsg IsNot Nothing Then
                For Each msg As String In MaterialFittingAndEstimation.ErrorMsg
                    errorMsg = errorMsg & msg & vbCrLf
                Next
            End If
            If errorMsg <> "" Then
                If ErrMsg Is Nothing Then ErrMsg = New List(Of String)
                ErrMsg.AddRange(errorMsg.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries))
                MessageBox.Show(errorMsg, "Material Batch Fit", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As Exception

        End Try
        Return oneSoil
    End Function


    ''' <summary>
    ''' Only the SVFLUX software is listed, and a soil without SVFlux settings is left untouched.
    ''' </summary>
    Private Shared Sub UpdateUnsavedSoilProperties(ByRef aSoil As OneSoil)
        Dim TheList As New List(Of GlobalSettings.SYMENIA_SOFTWARE)
        TheList.Add(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX)

        If aSoil.SoilSettings_SVFlux IsNot Nothing Then
            Dim Initializer As New InitializeMaterialForUse(TheList, aSoil.SoilUnit, "s", aSoil)
            Initializer.VisitSoilSVFlux(aSoil.SoilSettings_SVFlux)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the first soil whose SoilIndex matches. When none matches, the list is left
    ''' unchanged rather than extended, and a missing list is created empty.
    ''' </summary>
    Public Shared Sub UpdateModelMaterialList(objSYMENIAModel As LanroRenModel, thesoil As OneSoil)
        If objSYMENIAModel.svFEModelDataSource.SoilInfoList Is Nothing Then
            objSYMENIAModel.svFEModelDataSource.SoilInfoList = New List(Of OneSoil)
        End If
        Dim locateIndex As Integer = -1
        For kk As Integer = 0 To objSYMENIAModel.svFEModelDataSource.SoilInfoList.Count - 1
            If objSYMENIAModel.svFEModelDataSource.SoilInfoList(kk).SoilIndex = thesoil.SoilIndex Then
                locateIndex = kk
                Exit For
            End If
        Next
        If locateIndex > -1 Then
            objSYMENIAModel.svFEModelDataSource.SoilInfoList(locateIndex) = thesoil
        End If
    End Sub

End Class
End Namespace
