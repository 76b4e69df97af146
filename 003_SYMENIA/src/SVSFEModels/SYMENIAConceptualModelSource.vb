' Holds the project-level state of a conceptual model on top of SYMENIADataSource: unit system,
' kriging options, volume results, PDF and mesher settings, and nested settings classes that are
' stored with the project through XML serialization. Most property setters call
' MarkAsNeedingSaving. NeedsSaving and MarkAsSaved also use the dirty flags of the kriging options
' and volume results, so the model counts as changed when any of them is. MemberCopy backs the
' copy constructor; it deep-copies some members and shares others. Validate migrates legacy mesh
' settings, refreshes the lookup cache and bounding box, repairs the display view and pushes the
' unit type to piezometers and CPTs, while CheckModelGUIDIdentical reconciles ModelGUID with the
' project database record.
Imports System.ComponentModel
Imports SYMENIA.SYMENIAEntities
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports SYMENIA.View
Imports SYMENIA.SVClientProxy
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIA_DATA_ENGINE
Imports SYMENIA.SYMENIACommands
Imports SYMENIA.SVAnalysis
Imports SYMENIA.SYMENIA_DRAWING_CANVAS
Imports SYMENIA.SYMENIAUtilities.ProjectDataLoader
Imports SYMENIA.SYMENIAUtilities.SVManagerData
Imports SYMENIA.SYMENIAUtilities.SVManagerDBFunctions
Imports SYMENIA.Algorithms
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SVSFEModels.Pseudo3D
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SVSFEModels
    ''' <summary>
    ''' XmlRoot fixes the root element name that XmlSerializer writes and expects, so a file written
    ''' under one root name cannot be read after it is renamed.
    ''' </summary>
    <XmlRoot("SYMENIA_Project")>
    <Serializable> _
    Public Class SYMENIAConceptualModelSource
        Inherits SYMENIADataSource

        Public Const KEY_BASE_BE As Integer = 80000
        Public Const KEY_RANGE_BE As Integer = 19998

        Public Const KEY_PIEZOKRIGINGOPTS As Integer = 15
        Public Const KEY_CPTKRIGINGOPTS As Integer = 16

#Region "Constructors"
        ''' <summary>
        ''' Sets the inherited BoundingBoxIncludeInvisible flag to False; the field initializers
        ''' supply every other default.
        ''' </summary>
        Public Sub New()
            BoundingBoxIncludeInvisible = False
        End Sub

        ''' <summary>
        ''' Builds the copy entirely through MemberCopy, so any member that MemberCopy does not
        ''' assign keeps its field-initializer default here rather than the value from s.
        ''' </summary>
        Public Sub New(ByVal s As SYMENIAConceptualModelSource)
            MemberCopy(s)
        End Sub
#End Region

#Region "Private Data Members"
        Private _unitType As UNIT_TYPE = UNIT_TYPE.METRIC
        Private _ProjectID As String

        ''' <summary>
        ''' Legacy mesh settings: Validate copies their positive values into MesherSettings once and
        ''' then sets this field to Nothing, so it only holds data between loading and the first
        ''' Validate.
        ''' </summary>
        Private _meshSettings As New SYMENIA.ObsaLor.MESH_SETTINGS
        Private _krigingOptions As New KrigingOptionsCollection
        Private _drawingZOffset As Double = 0       ' Distance offset from original drawing

        ''' <summary>
        ''' Has no initializer, so DepositionalFillingData returns Nothing until a list is assigned.
        ''' MemberCopy shares this list reference with the source rather than copying the list.
        ''' </summary>
        Private _depositionFillingData As List(Of FillingData)

        Private _volumeResults As New VolumeCalculationResults

        Private _pdfSettings As New PDF_SETTINGS

        Private _tutorialManual As Boolean = False
        Private _verificationManual As Boolean = False
        Private _exampleManual As Boolean = False
        Private _distributionModel As Boolean = False
        ''' <summary>
        ''' A public field, not a property, so changing it does not mark the model as needing
        ''' saving.
        ''' </summary>
        Public TimeUnit As TimeUnits = TimeUnits.Days
#End Region


        ''' <summary>
        ''' Validate copies this into MesherSettings.Refine, but only while legacy mesh settings are
        ''' present.
        ''' </summary>
        Public UseTriangleConstraints As Boolean = False
        Public DEFAULT_INTERSECTOR_TOLERANCE As Double = 0.000000000001
        ''' <summary>
        ''' Takes the value of DEFAULT_INTERSECTOR_TOLERANCE once, at construction, because instance
        ''' fields initialize in declaration order; later changes to that public field do not reach
        ''' this one.
        ''' </summary>
        Public IntersectorTolerance As Double = DEFAULT_INTERSECTOR_TOLERANCE
        Public RestoreCoplanarTris As Boolean = True
        ''' <summary>
        ''' MesherSettings and the three settings objects below are classes that MemberCopy assigns
        ''' by reference, so a copied model and its source share, and mutate, the same instances.
        ''' </summary>
        Public MesherSettings As New CytaDex.MesherSettings()
        Public BoreMeshSettings As New BoreholeMeshSettings
        Public BoreTopoKey As Integer = -1
        Public BoreGenerateVolume As Boolean = True
        Public SensorDataVisSettings As New SensorDataVisualizationSettings
        Public OpenGroundCurrentSettings As New OpenGroundSettings

#Region "Properties"
        ''' <summary>
        ''' Changing the unit marks the model dirty but does not update existing piezometers and
        ''' CPTs; Validate is where the unit reaches those entities.
        ''' </summary>
        Public Property UnitType() As UNIT_TYPE
            Get
                Return _unitType
            End Get
            Set(ByVal value As UNIT_TYPE)
                _unitType = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other setters, assigning the project ID does not call MarkAsNeedingSaving.
        ''' </summary>
        Public Property ProjectID() As String
            Get
                Return _ProjectID
            End Get
            Set(ByVal value As String)
                _ProjectID = value
            End Set
        End Property

        ''' <summary>
        ''' The value may be Nothing; NeedsSaving, MarkAsSaved, MemberCopy and Validate all check
        ''' for that before using it.
        ''' </summary>
        Public Property KrigingOptions() As KrigingOptionsCollection
            Get
                Return _krigingOptions
            End Get
            Set(ByVal value As KrigingOptionsCollection)
                _krigingOptions = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Only a real change marks the model dirty, so reassigning the current value keeps a saved
        ''' model clean.
        ''' </summary>
        Public Property DrawingZOffset() As Double
            Get
                Return _drawingZOffset
            End Get
            Set(ByVal value As Double)
                If _drawingZOffset <> value Then
                    _drawingZOffset = value
                    MarkAsNeedingSaving()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Marks the model dirty on every assignment, even of the same list, but edits made inside
        ''' the list obtained from the getter are not tracked.
        ''' </summary>
        Public Property DepositionalFillingData() As List(Of FillingData)
            Get
                Return _depositionFillingData
            End Get
            Set(ByVal value As List(Of FillingData))
                _depositionFillingData = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Edits to the returned object's own properties are tracked by that object's dirty flag,
        ''' which NeedsSaving reads, so they count as changes without going through this setter.
        ''' </summary>
        Public Property VolumeResults() As VolumeCalculationResults
            Get
                Return _volumeResults
            End Get
            Set(ByVal value As VolumeCalculationResults)
                _volumeResults = value
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' Assigning Nothing stores a fresh default PDF_SETTINGS, so the setter never leaves the
        ''' field empty.
        ''' </summary>
        Public Property PDFSettings() As PDF_SETTINGS
            Get
                Return _pdfSettings
            End Get
            Set(ByVal value As PDF_SETTINGS)
                _pdfSettings = value
                If _pdfSettings Is Nothing Then
                    _pdfSettings = New PDF_SETTINGS
                End If
                MarkAsNeedingSaving()
            End Set
        End Property

        ''' <summary>
        ''' This flag and the three after it mark the model dirty on every assignment, whether or
        ''' not the value changes.
        ''' </summary>
        Public Property TutorialManual() As Boolean
            Get
                Return _tutorialManual
            End Get
            Set(ByVal value As Boolean)
                _tutorialManual = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property VerificationManual() As Boolean
            Get
                Return _verificationManual
            End Get
            Set(ByVal value As Boolean)
                _verificationManual = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property ExampleManual() As Boolean
            Get
                Return _exampleManual
            End Get
            Set(ByVal value As Boolean)
                _exampleManual = value
                MarkAsNeedingSaving()
            End Set
        End Property

        Public Property DistributionModel() As Boolean
            Get
                Return _distributionModel
            End Get
            Set(ByVal value As Boolean)
                _distributionModel = value
                MarkAsNeedingSaving()
            End Set
        End Property


#End Region

        ''' <summary>
        ''' Returns a box that spans the regions in X and Y and the surfaces in Z; makeNiceBox
        ''' optionally passes each axis through level generation.
        ''' </summary>
        Public Function GetBoundingBox(ByVal regions As List(Of GeometryNodeKeyData), ByVal surfaces As List(Of GeometryNodeKeyData), ByVal makeNiceBox As Boolean) As BoundingBox3d
            Dim bb As New BoundingBox3d
            ' Region points widen X and Y; any Z they contribute is discarded by the reset that
            ' follows.
            For Each gnkd As GeometryNodeKeyData In regions
                bb.Combine(gnkd.GeometryNode.PointsCurrent)
            Next
            ' Starting Z from an inverted range lets the first surface value set both limits, and
            ' it lets the check below detect that no surface contributed.
            bb.MinZ = Double.MaxValue
            bb.MaxZ = Double.MinValue
            For Each gnkd As GeometryNodeKeyData In surfaces
                ' A negative key marks a flat surface given only by Constant, which widens Z but
                ' never X or Y; for example, constants 12 and -3 give a Z range of -3 to 12.
                If gnkd.Key < 0 Then
                    If bb.MinZ > gnkd.Constant Then bb.MinZ = gnkd.Constant
                    If bb.MaxZ < gnkd.Constant Then bb.MaxZ = gnkd.Constant
                ElseIf gnkd.GeometryNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.GRID AndAlso gnkd.GeometryNode.GridXCurrent IsNot Nothing AndAlso gnkd.GeometryNode.GridYCurrent IsNot Nothing AndAlso gnkd.GeometryNode.GridZCurrent IsNot Nothing Then
                    ' Only the first and last entry of the X and Y axes are combined, so their extent
                    ' relies on these being the grid's end values; every Z value is checked.
                    If gnkd.GeometryNode.GridXCurrent.Count > 0 AndAlso gnkd.GeometryNode.GridYCurrent.Count > 0 AndAlso gnkd.GeometryNode.GridZCurrent.Count > 0 Then
                        bb.Combine(New Vector3d(gnkd.GeometryNode.GridXCurrent.Item(0), gnkd.GeometryNode.GridYCurrent.Item(0), gnkd.GeometryNode.GridZCurrent.Item(0)))
                        bb.Combine(New Vector3d(gnkd.GeometryNode.GridXCurrent.Item(gnkd.GeometryNode.GridXCurrent.Count - 1), gnkd.GeometryNode.GridYCurrent.Item(gnkd.GeometryNode.GridYCurrent.Count - 1), gnkd.GeometryNode.GridZCurrent.Item(gnkd.GeometryNode.GridZCurrent.Count - 1)))
                        For Each z As Double In gnkd.GeometryNode.GridZCurrent
                            If bb.MinZ > z Then bb.MinZ = z
                            If bb.MaxZ < z Then bb.MaxZ = z
                        Next
                    End If
                ElseIf gnkd.GeometryNode.DataType = GeometryNode.GEOMETRY_DATA_TYPE.MESH AndAlso gnkd.GeometryNode.PointsCurrent IsNot Nothing Then
                    ' Mesh surfaces widen all three axes with their points; surfaces of any other
                    ' type, or with missing grid or point data, are skipped.
                    bb.Combine(gnkd.GeometryNode.PointsCurrent)
                End If
            Next
            ' An axis that nothing widened stays inverted and falls back to 0 to 10. An axis that
            ' collapsed to one value is kept: a single flat surface at 5 gives a Z range of 5 to
            ' 5.
            If bb.MinX > bb.MaxX Then
                bb.MinX = 0
                bb.MaxX = 10
            End If
            If bb.MinY > bb.MaxY Then
                bb.MinY = 0
                bb.MaxY = 10
            End If
            If bb.MinZ > bb.MaxZ Then
                bb.MinZ = 0
                bb.MaxZ = 10
            End If
            ' Rounding runs per axis after the fallbacks, so it never receives an inverted range.
            If makeNiceBox Then
                SYMENIA.CalroTec.Algorithms.LevelCalculations.GenerateLevels(bb.MinX, bb.MaxX, bb.MinX, bb.MaxX)                ' That's ok setting the same grid variable twice on purpose
                SYMENIA.CalroTec.Algorithms.LevelCalculations.GenerateLevels(bb.MinY, bb.MaxY, bb.MinY, bb.MaxY)
                SYMENIA.CalroTec.Algorithms.LevelCalculations.GenerateLevels(bb.MinZ, bb.MaxZ, bb.MinZ, bb.MaxZ)
            End If
            Return bb
        End Function


        ''' <summary>
        ''' The model counts as unsaved when the kriging options or volume results report changes,
        ''' even if the base class does not. A newly built or copied VolumeCalculationResults starts
        ''' unsaved, so a fresh copy reports True until MarkAsSaved runs.
        ''' </summary>
        Public Overrides Function NeedsSaving() As Boolean
            If _krigingOptions IsNot Nothing AndAlso _krigingOptions.NeedsSaving Then
                Return True
            End If

            If _volumeResults IsNot Nothing AndAlso _volumeResults.NeedsSaving Then
                Return True
            End If

            Return MyBase.NeedsSaving()
        End Function

        ''' <summary>
        ''' Clears the child dirty flags as well as the base one; otherwise NeedsSaving would keep
        ''' returning True after a save.
        ''' </summary>
        Public Overrides Sub MarkAsSaved()
            If _krigingOptions IsNot Nothing Then
                _krigingOptions.MarkAsSaved()
            End If
            If _volumeResults IsNot Nothing Then
                _volumeResults.MarkAsSaved()
            End If
            MyBase.MarkAsSaved()
        End Sub


#Region "Copy"
        Public Overrides Sub MemberCopy(ByVal obj As Object)
            ' The self-check matters: copying from itself would set _krigingOptions to Nothing
            ' before reading it back, and the options would be lost.
            If Object.ReferenceEquals(Me, obj) = False Then
                MyBase.MemberCopy(obj)

                ' CType throws an InvalidCastException when obj is not a
                ' SYMENIAConceptualModelSource, and by then the base state has already been
                ' copied.
                Dim conceptModel As SYMENIAConceptualModelSource = CType(obj, SYMENIAConceptualModelSource)

                Me._unitType = conceptModel._unitType
                If conceptModel._meshSettings IsNot Nothing Then
                    Me._meshSettings = conceptModel._meshSettings.Clone
                Else
                    Me._meshSettings = Nothing
                End If

                ' Kriging options, volume results and PDF settings get new objects from copy
                ' constructors. Filling data and the public settings objects further down are
                ' shared by reference.
                Me._krigingOptions = Nothing
                If conceptModel._krigingOptions IsNot Nothing Then
                    Me._krigingOptions = New KrigingOptionsCollection(conceptModel._krigingOptions)
                End If
                Me._drawingZOffset = conceptModel._drawingZOffset
                Me._depositionFillingData = conceptModel._depositionFillingData
                ' The VolumeCalculationResults copy constructor reads its argument directly, so
                ' the source model must have non-null volume results.
                Me._volumeResults = New VolumeCalculationResults(conceptModel._volumeResults)
                Me._pdfSettings = New PDF_SETTINGS(conceptModel._pdfSettings)

                Me._tutorialManual = conceptModel._tutorialManual
                Me._verificationManual = conceptModel._verificationManual
                Me._exampleManual = conceptModel._exampleManual
                Me._distributionModel = conceptModel._distributionModel
                Me.TimeUnit = conceptModel.TimeUnit

                Me.RestoreCoplanarTris = conceptModel.RestoreCoplanarTris
                Me.IntersectorTolerance = conceptModel.IntersectorTolerance
                Me.UseTriangleConstraints = conceptModel.UseTriangleConstraints
                Me.MesherSettings = conceptModel.MesherSettings
                Me.BoreMeshSettings = conceptModel.BoreMeshSettings
                Me.BoreTopoKey = conceptModel.BoreTopoKey
                Me.BoreGenerateVolume = conceptModel.BoreGenerateVolume
                Me.SensorDataVisSettings = conceptModel.SensorDataVisSettings
                Me.OpenGroundCurrentSettings = conceptModel.OpenGroundCurrentSettings
                Me._ProjectID = conceptModel._ProjectID
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Brings a loaded model into a consistent state. It can run more than once, because the
        ''' legacy mesh migration clears its own input.
        ''' </summary>
        Public Overrides Sub Validate()
            MyBase.Validate()

            If _meshSettings IsNot Nothing Then
                Me.MesherSettings.Refine = Me.UseTriangleConstraints
                ' A zero or negative legacy value leaves the matching MesherSettings value
                ' unchanged. For example, an angle of 30 becomes a MinAngle of 20, while 12 is
                ' used as is.
                If _meshSettings.Angle_Constraint > 0 Then
                    Me.MesherSettings.MinAngle = Math.Min(_meshSettings.Angle_Constraint, 20.0) ' Never be greater than 20 degrees
                End If
                If _meshSettings.Mesh_Spacing > 0 Then
                    Me.MesherSettings.MaxEdgeLength = CType(_meshSettings.Mesh_Spacing, Double)
                End If
                If _meshSettings.coordTorelance > 0 Then
                    Me.MesherSettings.Tolerance = Double.Parse(_meshSettings.coordTorelance.ToString)
                End If

                ' Dropping the legacy settings keeps later Validate calls from overwriting edits
                ' made to MesherSettings.
                _meshSettings = Nothing
            End If


            If _krigingOptions IsNot Nothing Then
                _krigingOptions.Validate()
            End If

            Me.RebuildEntityLookupCache()
            Me.RecalculateBoundingBox(False)

            ' Slice views need a slice index; with none selected (a negative index), the view
            ' falls back to XYZView.
            If Me.CurrentDisplayView = DisplayView.SDSlice OrElse Me.CurrentDisplayView = DisplayView.XZSlice OrElse Me.CurrentDisplayView = DisplayView.YZSlice Then
                If Me.CurrentDisplaySlice < 0 Then
                    Me.CurrentDisplayView = DisplayView.XYZView
                End If
            End If

            ' Each entity stores its own value unit, and this loop is where UnitType reaches
            ' existing piezometers and CPTs, since the UnitType setter does not touch them.
            For Each p As Piezometer In Me.GetEntitiesNonSynch(Of Piezometer)
                p.ValueUnit = UnitType
            Next

            For Each p As CPT In Me.GetEntitiesNonSynch(Of CPT)
                p.ValueUnit = UnitType
            Next
        End Sub

        ''' <summary>
        ''' After the base validation, registers the key of every arrow head, circle, font, label,
        ''' legend, line, point and slope triangle view template through InsertIndexID, then runs
        ''' SYMENIAValidate_ArtPreCanvas. sourceVersion is only passed to the base.
        ''' </summary>
        Public Overrides Sub SYMENIAValidate(ByVal viewTemplate As LanroRenTemplate, ByVal sourceVersion As Integer)
            MyBase.SYMENIAValidate(viewTemplate, sourceVersion)

            For Each template As ArrowHeadViewTemplate In viewTemplate.AllArrowHeadViewTemplates
                InsertIndexID(template.Key)
            Next

            For Each template As CircleViewTemplate In viewTemplate.AllCircleViewTemplates
                InsertIndexID(template.Key)
            Next

            For Each template As FontViewTemplate In viewTemplate.AllFontViewTemplates
                InsertIndexID(template.Key)
            Next

            For Each template As LabelViewTemplate In viewTemplate.AllLabelViewTemplates
                InsertIndexID(template.Key)
            Next

            For Each template As LegendViewTemplate In viewTemplate.AllLegendViewTemplates
                InsertIndexID(template.Key)
            Next

            For Each template As LineViewTemplate In viewTemplate.AllLineViewTemplates
                InsertIndexID(template.Key)
            Next

            For Each template As PointViewTemplate In viewTemplate.AllPointViewTemplates
                InsertIndexID(template.Key)
            Next

            For Each template As SlopeTriangleViewTemplate In viewTemplate.AllSlopeTriangleViewTemplates
                InsertIndexID(template.Key)
            Next

            SYMENIAValidate_ArtPreCanvas()
        End Sub

        ''' <summary>
        ''' Compares this model's GUID and path with the database entry and sets isUnique, possibly
        ''' replacing or restoring ModelGUID. Only .SVP files are checked, and nothing happens
        ''' without a loaded configuration.
        ''' </summary>
        Public Sub CheckModelGUIDIdentical(ByVal modelPath As String)
            If modelPath.ToUpper.EndsWith(".SVP", StringComparison.OrdinalIgnoreCase) Then
                If GlobalSettings.SYMENIA_Config IsNot Nothing Then
                    Try
                        Dim checkModelName As String = System.IO.Path.GetFileNameWithoutExtension(modelPath)
                        Dim foundModelPath As String = ""
                        Dim foundModelName As String = ""
                        Dim foundModelID As Guid = Guid.Empty
                        Dim db As New SYMENIAUtilities.SQLiteDBFunctions(GlobalSettings.SYMENIA_Config.ProjectDatabaseName, GlobalSettings.SYMENIA_SOFTWARE.SVMANAGER)
                        isUnique = True
                        ' GetOneModelID fills foundModelPath and foundModelID. When it returns
                        ' False, or when the GUID and path both differ, the model stays unique and
                        ' ModelGUID is unchanged.
                        If GetOneModelID(Me.ModelGUID, modelPath, foundModelPath, foundModelID, db) Then
                            If modelPath = foundModelPath AndAlso Me.ModelGUID = foundModelID Then
                                ' Same name, same path, and same GUID as the original model: all is well in the universe
                                isUnique = True
                            ElseIf Me.ModelGUID = foundModelID Then
                                ' Same model GUID
                                foundModelName = System.IO.Path.GetFileNameWithoutExtension(foundModelPath)
                                ' Example: the database knows Site.svp in folder One. Opening
                                ' Site.svp from folder Two with the same GUID keeps the GUID but
                                ' clears isUnique, while opening a renamed Site2.svp gets a fresh
                                ' GUID.
                                If (checkModelName = foundModelName) Then
                                    'that's ok because the original designated by the ModelGUID retains its name, and differently loaded may have the same ModelID (e.g. loaded from LEManager)
                                    isUnique = False
                                Else
                                    'bad because the renamed duplicate model has the same modelID as the original model and there should be a new ModelID
                                    Me.ModelGUID = Guid.NewGuid
                                    isGUIDChanged = True
                                    isUnique = True
                                End If

                            ElseIf modelPath = foundModelPath AndAlso System.IO.Path.GetFileName(Application.ExecutablePath).ToUpper <> "PLAXISLEManager.EXE" Then
                                ' Same path but different GUID from a normal LanroRen instance -> Model had been altered with the GUID and SYMENIA has already seen this model before
                                If GlobalSettings.SYMENIA_Config.QAQC Then
                                    ' In QAQC mode the user decides: Yes restores the GUID
                                    ' recorded in the database, and No keeps the altered GUID and
                                    ' appends a note to System_Error.log, in the branded folder
                                    ' under the user's Personal folder.
                                    If MessageBox.Show(GlobalSettings.Language.Translate("TR_ModelGUID{param1}HasBeenAlteredSinceLastScanUpdate", checkModelName, Nothing, Nothing, Nothing, Nothing), GlobalSettings.Language.Translate("TR_Delete", Nothing, Nothing, Nothing, Nothing, Nothing), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                                        Me.ModelGUID = foundModelID
                                    Else
                                        Dim sw As New IO.StreamWriter(Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\" & GlobalSettings.GetBrandedSoftwareName(GlobalSettings.SYMENIA_SOFTWARE.LANROREN) & "\System_Error.log", True)
                                        sw.WriteLine("Log file generated by PRINOTEC LE " & GlobalSettings.SoftwareVersion & " Model: " & modelPath & ", " & Now.ToLongDateString)
                                        sw.WriteLine()
                                        sw.WriteLine(GlobalSettings.Language.Translate("TR_ModelGUID{param1}HasBeenAlteredSinceLastScan", checkModelName, Nothing, Nothing, Nothing, Nothing))
                                        sw.WriteLine()
                                        sw.Close()
                                        sw = Nothing
                                    End If
                                Else
                                    ' Outside QAQC mode the database GUID is restored without
                                    ' asking.
                                    Me.ModelGUID = foundModelID
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' Any failure, including database or log file errors, is shown in a
                        ' message box and not rethrown, so the caller continues with whatever GUID
                        ' state had been reached.
                        MessageBox.Show(ex.ToString, "Check Model ID", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Mesher settings for boreholes. The constructor replaces several base defaults, and the
        ''' class adds three fields of its own.
        ''' </summary>
        <Serializable> Public Class BoreholeMeshSettings
            Inherits CytaDex.MesherSettings
            Public Sub New()
                HullAlpha = 100
                Tolerance = 0.0001
                Refine = True
                MinAngle = 4
                MaxEdgeLength = Double.NaN
                OptimizationIterations = 0
                C1Continuous = False
            End Sub
            Public ResolveOverlaps As Boolean = True
            Public PointMergeDistance As Double = 0.1
            Public IgnoreBottomZ As Boolean = True
        End Class

        ''' <summary>
        ''' The default dates are read from the clock when each instance is constructed, so a fresh
        ''' instance covers the year up to its creation; deserialization then replaces them with
        ''' stored values where present.
        ''' </summary>
        <Serializable> Public Class SensorDataVisualizationSettings
            Public Enable As Boolean = False
            Public AbsoluteTime As Boolean = False
            Public MaxTimeIncrement As Double = 1 'Days
            Public MaxTimeRange As Double = 180 'Days
            Public VisualizationDateRel As Double
            Public StartDateRelative As Double = 0 'Days
            Public EndDateRelative As Double = 0 'Days
            Public VisualizationDate As DateTime = DateTime.Now()
            Public StartDate As DateTime = DateTime.Now() - TimeSpan.FromDays(365)
            Public EndDate As DateTime = DateTime.Now()
        End Class
        ''' <summary>
        ''' Every string field defaults to String.Empty rather than Nothing, so readers can use them
        ''' without null checks.
        ''' </summary>
        <Serializable> Public Class OpenGroundSettings
            Public Enum OpenGroundUpdateMode
                OnlyNew
                NewAndModified
            End Enum
            Public ProjectId As String = String.Empty
            Public LocationGroup As String = String.Empty
            Public RegionKey As Integer = -1 'regionkey = -1 add new, =key => update
            Public LithoFieldIndex As Integer = 0
            Public CustomLithoField As String = String.Empty
            Public UpdateMode As OpenGroundUpdateMode = OpenGroundUpdateMode.OnlyNew
        End Class

        ''' <summary>
        ''' Volume calculation results with their own dirty flag. _notSaved is private, so
        ''' XmlSerializer neither writes nor reads it.
        ''' </summary>
        <Serializable> Public Class VolumeCalculationResults
            ''' <summary>
            ''' Starts True, so a new, copied or freshly deserialized instance reports NeedsSaving
            ''' until MarkAsSaved is called.
            ''' </summary>
            Private _notSaved As Boolean = True

            Public Sub New()
            End Sub
            ''' <summary>
            ''' Copies all six values through the property setters. The copy still starts unsaved
            ''' because nothing here sets _notSaved to False, and vcr must not be Nothing.
            ''' </summary>
            Public Sub New(ByVal vcr As VolumeCalculationResults)
                Me.Description = vcr.Description
                Me.Volume = vcr.Volume
                Me.UpperBound = vcr.UpperBound
                Me.LowerBound = vcr.LowerBound
                Me.PercentError = vcr.PercentError
                Me.Iterations = vcr.Iterations
            End Sub

            Private _description As String
            Public Property Description() As String
                Get
                    Return _description
                End Get
                Set(ByVal value As String)
                    If _description <> value Then
                        _description = value
                        _notSaved = True
                    End If
                End Set
            End Property

            Private _volume As Double

            ''' <summary>
            ''' XmlAttribute makes the numeric values serialize as attributes, while Description,
            ''' which lacks it, is written as a child element.
            ''' </summary>
            <XmlAttribute()>
            Public Property Volume() As Double
                Get
                    Return Me._volume
                End Get
                Set(ByVal value As Double)
                    ' Each setter marks the results dirty only on an actual change. Because NaN
                    ' never equals itself, assigning NaN always marks them dirty.
                    If (Me._volume <> value) Then
                        Me._volume = value
                        Me._notSaved = True
                    End If
                End Set
            End Property
            Private _upperBound As Double

            <XmlAttribute()>
            Public Property UpperBound() As Double
                Get
                    Return Me._upperBound
                End Get
                Set(ByVal value As Double)
                    If (Me._upperBound <> value) Then
                        Me._upperBound = value
                        Me._notSaved = True
                    End If
                End Set
            End Property
            Private _lowerBound As Double

            <XmlAttribute()>
            Public Property LowerBound() As Double
                Get
                    Return Me._lowerBound
                End Get
                Set(ByVal value As Double)
                    If (Me._lowerBound <> value) Then
                        Me._lowerBound = value
                        Me._notSaved = True
                    End If
                End Set
            End Property
            Private _percentError As Double

            <XmlAttribute()>
            Public Property PercentError() As Double
                Get
                    Return Me._percentError
                End Get
                Set(ByVal value As Double)
                    If (Me._percentError <> value) Then
                        Me._percentError = value
                        Me._notSaved = True
                    End If
                End Set
            End Property
            Private _iterations As Integer

            <XmlAttribute()>
            Public Property Iterations() As Integer
                Get
                    Return Me._iterations
                End Get
                Set(ByVal value As Integer)
                    If (Me._iterations <> value) Then
                        Me._iterations = value
                        Me._notSaved = True
                    End If
                End Set
            End Property


            ''' <summary>
            ''' Read by the outer model's NeedsSaving.
            ''' </summary>
            Public Overridable Function NeedsSaving() As Boolean
                Return _notSaved
            End Function

            ''' <summary>
            ''' Called from the outer model's MarkAsSaved.
            ''' </summary>
            Public Overridable Sub MarkAsSaved()
                _notSaved = False
            End Sub

        End Class


    End Class
End Namespace
