' Holds one pile model and writes it as XML under the SYMENIA_Pile root. It keeps the unit system,
' time unit, start date, PDF and manual flags, the IDs, five pile sub-objects (general, settings,
' geometry, material and results), and the soil, soil-layer and load lists. The unit, time, date,
' PDF and flag setters call MarkAsNeedingSaving so that edits flag the model for saving.
' SYMENIAValidate_SVPILEGENERAL repairs empty or out-of-range values after loading.
' CheckModelGUIDIdentical reconciles the model GUID with the record in the project database. The
' soil methods keep the layers' SoilIndex references in line with SoilInfoList, where 0 means no
' soil.
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAUtilities.SVManagerDBFunctions

Namespace SVSFEModels
    <Serializable(), System.Xml.Serialization.XmlRoot("SYMENIA_Pile")>
    Partial Public Class SYMENIAPileModelSource
        Inherits SYMENIADataSource

        Public Const KEY_BASE_BE = 90000
        Public Const KEY_RANGE_BE = 19999

        Private _unitType As GeneralDEF.UNIT_TYPE = GeneralDEF.UNIT_TYPE.METRIC
        Private _timeUnit As String = "s"
        Private _simulationStartDate As Date = Today()
        Private _pdfSettings As GeneralDEF.PDF_SETTINGS = New GeneralDEF.PDF_SETTINGS()
        Private _tutorialManual As Boolean = False
        Private _verificationManual As Boolean = False
        Private _exampleManual As Boolean = False
        Private _distributionModel As Boolean = False

        Private _strProjectID As String = ""
        Private _strProblemID As String = ""

        Private _pileGeneral As TalteTroGeneral 'General
        Private _pileSettings As TalteTroSettings 'SETTINGS

        Private _pileGeometry As TalteTroGeometry 'GEOMETRY

        Private _pileMaterial As TalteTroMaterial

        Private _pileResult As TalteTroResults


#Region "Crucial data  (need to be deep copiable)"

        ''' <summary>
        ''' SoilIndex on each OneSoil is the key that layers point to and that GetPileMaterialObject
        ''' looks up; only keys above 0 can be found.
        ''' </summary>
        <System.Xml.Serialization.XmlArray("Soils"), System.Xml.Serialization.XmlArrayItem("Soil", GetType(OneSoil))>
        Public SoilInfoList As New List(Of OneSoil)

        <System.Xml.Serialization.XmlArray("SoilLayers"), System.Xml.Serialization.XmlArrayItem("Layer", GetType(OnePileSoilLayer))>
        Public SoilLayerList As New List(Of OnePileSoilLayer)

        <System.Xml.Serialization.XmlArray("PileLoads"), System.Xml.Serialization.XmlArrayItem("Load", GetType(OnePileLoad))>
        Public LoadList As New List(Of OnePileLoad)

#End Region

        ''' <summary>
        ''' XmlSerializer uses this parameterless constructor, so a deserialized model starts with
        ''' fresh sub-objects from Initialize before the XML values are applied.
        ''' </summary>
        Public Sub New()

            BoundingBoxIncludeInvisible = False

            Initialize()
        End Sub
        ''' <summary>
        ''' Initialize is not run here, so the pile sub-objects and BoundingBoxIncludeInvisible are
        ''' left to whatever MemberCopy sets.
        ''' </summary>
        Public Sub New(s As SYMENIAConceptualModelSource)
            MemberCopy(s)
        End Sub
        Private Sub Initialize()

            PileGeneral = New TalteTroGeneral
            PileSettings = New TalteTroSettings
            PileGeometry = New TalteTroGeometry
            PileMaterial = New TalteTroMaterial
            PileResult = New TalteTroResults

        End Sub


        <System.Xml.Serialization.XmlAttribute()>
        Public Property UnitType As GeneralDEF.UNIT_TYPE
            Get
                Return _unitType
            End Get
            Set(value As GeneralDEF.UNIT_TYPE)
                ' Only a real change marks the model for saving; assigning the current value again
                ' leaves the save flag alone.
                If _unitType <> value Then
                    _unitType = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        <System.Xml.Serialization.XmlAttribute()>
        Public Property TimeUnit As String
            Get
                Return _timeUnit
            End Get
            Set(value As String)
                If _timeUnit <> value Then
                    _timeUnit = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        <System.Xml.Serialization.XmlAttribute()>
        Public Property SimulationStartDate As Date
            Get
                Return _simulationStartDate
            End Get
            Set(value As Date)
                If _simulationStartDate <> value Then
                    _simulationStartDate = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property
        Public Property PDFSettings As GeneralDEF.PDF_SETTINGS
            Get
                Return _pdfSettings
            End Get
            Set(value As GeneralDEF.PDF_SETTINGS)
                ' Nothing is replaced with a default instance, so the getter does not return
                ' Nothing after a set. The model is marked for saving even when the same object is
                ' assigned.
                _pdfSettings = value
                If _pdfSettings Is Nothing Then
                    _pdfSettings = New GeneralDEF.PDF_SETTINGS()
                End If
                MarkAsNeedingSaving()
            End Set
        End Property
        Public Property TutorialManual() As Boolean
            Get
                Return _tutorialManual
            End Get
            Set(value As Boolean)
                ' Unlike UnitType, this flag and the three below it mark the model for saving on
                ' every assignment, changed or not.
                _tutorialManual = value
                MarkAsNeedingSaving()
            End Set
        End Property
        Public Property VerificationManual() As Boolean
            Get
                Return _verificationManual
            End Get
            Set(value As Boolean)
                _verificationManual = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property ExampleManual() As Boolean
            Get
                Return _exampleManual
            End Get
            Set(value As Boolean)
                _exampleManual = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property DistributionModel() As Boolean
            Get
                Return _distributionModel
            End Get
            Set(value As Boolean)
                _distributionModel = value
                MarkAsNeedingSaving()
            End Set
        End Property
        ''' <summary>
        ''' Excluded from XML and never marks the model for saving, so it is not stored with the
        ''' model file.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()>
        Public Property ProjectID As String
            Get
                Return _strProjectID
            End Get
            Set(value As String)
                _strProjectID = value
            End Set
        End Property
        ''' <summary>
        ''' The backing field is _strProblemID, and the value is written as the Model_ID element.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("Model_ID")>
        Public Property ModelID As String
            Get
                Return _strProblemID
            End Get
            Set(value As String)
                _strProblemID = value
            End Set
        End Property

        ''' <summary>
        ''' The pile sub-object setters neither mark the model for saving nor replace Nothing;
        ''' SYMENIAValidate_SVPILEGENERAL restores only PileGeneral.
        ''' </summary>
        Public Property PileSettings As TalteTroSettings
            Get
                Return _pileSettings
            End Get
            Set(value As TalteTroSettings)
                _pileSettings = value
            End Set
        End Property
        Public Property PileGeometry As TalteTroGeometry
            Get
                Return _pileGeometry
            End Get
            Set(value As TalteTroGeometry)
                _pileGeometry = value
            End Set
        End Property
        Public Property PileGeneral As TalteTroGeneral
            Get
                Return _pileGeneral
            End Get
            Set(value As TalteTroGeneral)
                _pileGeneral = value
            End Set
        End Property
        Public Property PileMaterial As TalteTroMaterial
            Get
                Return _pileMaterial
            End Get
            Set(value As TalteTroMaterial)
                _pileMaterial = value
            End Set
        End Property
        Public Property PileResult As TalteTroResults
            Get
                Return _pileResult
            End Get
            Set(value As TalteTroResults)
                _pileResult = value
            End Set
        End Property
        ''Compare the stored model GUID with the current GUID:
        Public Sub CheckModelGUIDIdentical(modelPath As String)


            ''For a pile model file, need to check the duplicate GUID
            If modelPath.ToUpper.EndsWith(".SVPL", StringComparison.OrdinalIgnoreCase) Then

                ' The project database name comes from this configuration, so without it no check
                ' is made and isUnique is left untouched.
                If Not GlobalSettings.SYMENIA_Config Is Nothing Then

                    Try

                        Dim modelName As String = System.IO.Path.GetFileNameWithoutExtension(modelPath)
                        Dim oldModelName = ""
                        Dim tempName As String = ""
                        Dim oldModelGUID As Guid = Guid.Empty

                        'Two cases here, one is the model path has been modified after last scan, another is the model path is unchanged.
                        'in the latter case, need to ask user to update the GUID, 
                        'first case, just generate a new GUID automatically.
                        Dim projectDBFunction As New SYMENIA.SYMENIAUtilities.SQLiteDBFunctions(GlobalSettings.SYMENIA_Config.ProjectDatabaseName, GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER)
                        ' GetOneModelID fills oldModelName, which is compared with the full path,
                        ' and oldModelGUID. When it returns False, no branch runs and the model is
                        ' treated as unique further down.
                        If SVManagerDBFunctions.GetOneModelID(Me.ModelGUID, modelPath, oldModelName, oldModelGUID, projectDBFunction) Then

                            ' Example: the store holds C:\A\pile.svpl with GUID G, and this model
                            ' is C:\A\pile.svpl with GUID G, so it is unique and returns at once.
                            If (modelPath = oldModelName) AndAlso (ModelGUID = oldModelGUID) Then
                                isUnique = True
                                Return

                            ElseIf ModelGUID = oldModelGUID Then
                                'Model path different from scan and Model GUID exists in system (copy/paste existing model and rename model in Windows Explorer)
                                tempName = (IO.Path.GetFileNameWithoutExtension(oldModelName))
                                ' Only file names without extensions are compared. C:\B\pile.svpl
                                ' with stored GUID G matches "pile" and is flagged as not unique,
                                ' while C:\B\pile2.svpl gets a new GUID.
                                If modelName = tempName Then
                                    ''In this case, just show a warning meassage
                                    isUnique = False
                                    Return
                                Else
                                    ' isGUIDChanged tells callers that the GUID was replaced here.
                                    ModelGUID = System.Guid.NewGuid()
                                    isGUIDChanged = True
                                    isUnique = True
                                End If


                            ElseIf (modelPath = oldModelName) AndAlso Not System.IO.Path.GetFileName(Application.ExecutablePath).ToUpper() = "PLAXISLEMANAGER.EXE" Then
                                'Model path same as store and Model GUID differs from store (changes to an existing model whose GUID has changed since last scan)

                                If (GlobalSettings.SYMENIA_Config.QAQC = True) Then

                                    ' Yes restores the stored GUID. No keeps the current GUID and
                                    ' only records the mismatch in the log file below.
                                    If MessageBox.Show(GlobalSettings.Language.Translate("TR_ModelGUID{param1}HasBeenAlteredSinceLastScanUpdate", modelName, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("TR_Delete", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                                        ModelGUID = oldModelGUID

                                    Else
                                        ''Save to the file, for further check
                                        Dim myStream As New IO.StreamWriter(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\" & SYMENIA.GlobalSettings.GetBrandedSoftwareName(GlobalSettings.SYMENIA_SOFTWARE.LANROREN) & "\System_Error.log", True)

                                        myStream.WriteLine("Log file generated by PRINOTEC LE " & GlobalSettings.SoftwareVersion & " Model: " & modelPath & ", " & Now.ToLongDateString)
                                        myStream.WriteLine()
                                        myStream.WriteLine(GlobalSettings.Language.Translate("TR_ModelGUID{param1}HasBeenAlteredSinceLastScan", modelName, Nothing, Nothing, Nothing, Nothing))
                                        myStream.WriteLine()

                                        myStream.Close()
                                        myStream = Nothing

                                    End If


                                Else
                                    ' Outside QAQC mode the stored GUID is restored without
                                    ' asking.
                                    ModelGUID = oldModelGUID

                                End If

                            End If
                        End If
                        ' Reached after a failed lookup and after every branch that does not
                        ' return early, including the path-match, GUID-mismatch case and the
                        ' restore cases.
                        isUnique = True
                    Catch ex As Exception
                        ' On an exception the error text is shown and isUnique keeps its previous
                        ' value.
                        MessageBox.Show(ex.ToString(), "Check Model ID", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try

                End If

            End If

        End Sub
        Public Sub SYMENIAValidate_SVPILEGENERAL()

            MyBase.Validate()

            If PileGeneral Is Nothing Then
                PileGeneral = New TalteTroGeneral()
            End If

            ' The viscosity conversion below uses TimeUnit, so an empty unit is reset before it is
            ' needed.
            If TimeUnit = "" Then TimeUnit = "s"

            ' DateTimePicker rejects values outside its range (its minimum is 1753), so a date
            ' such as Date.MinValue would fail when shown in a picker.
            If CreationDate < DateTimePicker.MinimumDateTime OrElse CreationDate > DateTimePicker.MaximumDateTime Then
                CreationDate = Date.Now
            End If

            If LastModifiedDate < DateTimePicker.MinimumDateTime OrElse LastModifiedDate > DateTimePicker.MaximumDateTime Then
                LastModifiedDate = Date.Now
            End If

            ' These defaults depend on UnitType, so UnitType must already hold the model's unit
            ' system when validation runs.
            If Not PileGeneral.IsPWValid() Then
                PileGeneral.PW = GeneralDEF.UNITS.GetDEFWaterDensity(Me.UnitType)
            End If

            If Not PileGeneral.IsG0Valid() Then
                PileGeneral.G0 = GeneralDEF.UNITS.GetDEFGravity(Me.UnitType)
            End If

            If Not PileGeneral.IsWaterNormalViscosityValid() Then
                ' The default is given in metric units per second and converted into the model's
                ' unit system and TimeUnit.
                PileGeneral.WaterNormalViscosity = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW, "viscosity", 1, Me.UnitType, "s", Me.TimeUnit, CSng(0.001009), "", "")
            End If

        End Sub
        ''' <summary>
        ''' Exit For is needed because the loop bound was fixed before RemoveAt. Continuing after a
        ''' removal would index past the shortened list.
        ''' </summary>
        Public Sub DeleteOneSoil(materialIndex As Integer)

            Dim iRow As Integer = 0
            For iRow = 0 To SoilInfoList.Count - 1
                If SoilInfoList(iRow).SoilIndex = materialIndex Then

                    SoilInfoList.RemoveAt(iRow)

                    ' Layers that used the removed soil are reset to SoilIndex 0, which
                    ' GetPileMaterialObject treats as no material.
                    RemoveMaterialIndexReference(materialIndex)

                    Exit For

                End If
            Next
        End Sub
        ''' <summary>
        ''' Every matching layer is reset, not only the first one, and Nothing entries are skipped.
        ''' </summary>
        Public Sub RemoveMaterialIndexReference(materialIndex As Integer)
            Dim oneLayer As OnePileSoilLayer = Nothing
            For layerIndex As Integer = 0 To SoilLayerList.Count - 1
                oneLayer = SoilLayerList.Item(layerIndex)

                If Not oneLayer Is Nothing Then

                    If oneLayer.SoilIndex = materialIndex Then
                        oneLayer.SoilIndex = 0
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Check if input pile material name is unique
        ''' </summary>
        ''' <param name="materialName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function duplicateMaterialName(oneSoil As OneSoil, materialName As String) As Boolean
            ' Returns True when the name is already taken. Example: with soils 1 "Clay" and 2
            ' "Sand", checking soil 2 with " Clay " trims to "Clay", matches soil 1 and gives
            ' True. Checking soil 1 with "Clay" skips soil 1 itself and gives False.
            Dim boolValid As Boolean = False

            ' The search runs over a deep copy of SoilInfoList, not over the list's own objects.
            Dim cloned_SoilInfoList As List(Of OneSoil) = SVCommon.Extensions.CloneExtensions.DeepClone(Of List(Of OneSoil))(SoilInfoList, True)

            Dim iRow As Integer = 0
            Dim tSoil As OneSoil = Nothing
            If Not cloned_SoilInfoList Is Nothing Then

                For iRow = 0 To cloned_SoilInfoList.Count - 1
                    tSoil = cloned_SoilInfoList.Item(iRow)

                    ' The soil being edited is excluded by its SoilIndex, so it can keep its own
                    ' name.
                    If tSoil.SoilIndex <> oneSoil.SoilIndex Then

                        If tSoil.SoilName.Trim = materialName.Trim Then
                            boolValid = True

                            Exit For
                        End If
                    End If
                Next
            End If

            Return boolValid

        End Function
        Public Function GetPileMaterialObject(key As Integer) As OneSoil
            'Global key of material object
            If Me.SoilInfoList Is Nothing OrElse Me.SoilInfoList.Count = 0 Then
                Return Nothing
            ElseIf key <= 0 Then
                Return Nothing
            Else

                ' The first soil with a matching SoilIndex is returned, so duplicate keys after it
                ' are never reached.
                For Each curOneSoil As OneSoil In Me.SoilInfoList
                    If Not curOneSoil Is Nothing AndAlso curOneSoil.SoilIndex = key Then
                        Return curOneSoil

                    End If
                Next
                Return Nothing
            End If

        End Function

    End Class

End Namespace
