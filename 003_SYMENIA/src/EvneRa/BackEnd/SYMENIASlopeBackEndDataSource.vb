' Holds the back-end slope stability results and display settings for one model, and turns them
' into what the views draw: slip-surface lists, factor-of-safety grids, critical masses, contour
' ranges, FoS bands and slice template keys. Per-method, per-iteration results are read through
' one flat index, the method's position plus the method count times the iteration. Every filter
' and bounding-box query keys off methodIndex_To_Show and iterationIndex_To_Show. SetDataMaxFs
' scans every result source for the 0 to 6 factor range, SetMaxFs turns that range into contour
' levels, and SynchronizeSlipSurfaceColorMap runs both when needed before syncing with the view
' template. UpdateVisibleSlips fills the visible-slip lists that IsSlipVisible and
' CalculateFOSBands read, so it must run again after filter settings change. SYMENIAValidate
' repairs entity keys, 3D rotation data and template keys after loading, and Dispose releases the
' filled user entities.
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports System.Xml.Serialization
Imports SYMENIA.View
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.EvneRa.ImportExportModels
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.SYMENIAUtilities.Algorithms
Imports SYMENIA.CalroTec.Algorithms.Clipper
Imports System.Collections.ObjectModel
Imports SYMENIA.SVSFEModels.EvneRa.S3D
Imports SYMENIA.SVSFEModels.EvneRa.S3D.Model
Imports SYMENIA.SVSFEModels.EvneRa.SAFE.SAFEDEF
Imports SYMENIA.SVSFEModels.EvneRa.S2D.Model
Imports Newtonsoft.Json
Imports SYMENIA.SVSFEModels.EvneRa.Common.RFEM
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SVSCAD
Imports System.Drawing
Imports System.Windows.Forms

Namespace EvneRa.BackEnd

    ''' <summary>
    ''' Marked serializable and annotated for XmlSerializer. The XmlArray and XmlElement names on
    ''' the members below are the stored element names, so renaming such a member keeps old files
    ''' readable, but changing an attribute name does not.
    ''' </summary>
    <Serializable()>
    Public Class SYMENIASlopeBackEndDataSource
        Implements IDisposable

        ''' <summary>
        ''' Shared by all instances; in this class it only reports how many 2D slips became visible
        ''' after a filter update.
        ''' </summary>
        Private Shared _logger As NLog.Logger = NLog.LogManager.GetCurrentClassLogger()

        ''' <summary>
        ''' Optional listener; while it stays Nothing, progress updates from CalculateFOSBands are
        ''' dropped.
        ''' </summary>
        Private _progressCallback As ProgressCallbackDelegate = Nothing
        ''' <summary>
        ''' The last reported percentage; RunProgressCallback sends it together with the message, so
        ''' callers set both fields before calling it.
        ''' </summary>
        Private _progress As Integer
        Private _progressMessage As String

        ''' <summary>
        ''' Write-only, so callers can attach a progress listener but cannot read it back; assigning
        ''' Nothing detaches it.
        ''' </summary>
        Public WriteOnly Property ProgressCallback As ProgressCallbackDelegate
            Set(value As ProgressCallbackDelegate)
                _progressCallback = value
            End Set
        End Property

        ''' <summary>
        ''' Forwards the current percentage and message to the listener and does nothing when none
        ''' is attached.
        ''' </summary>
        Private Sub RunProgressCallback()
            If Not (_progressCallback Is Nothing) Then
                _progressCallback(_progress, _progressMessage)
            End If
        End Sub
        ''' <summary>
        ''' Receives a percentage and a status message; CalculateFOSBands sends 1 when a band starts
        ''' and then the share of that band's slips processed so far.
        ''' </summary>
        Public Delegate Sub ProgressCallbackDelegate(progress As Integer, message As String)

        ''' <summary>
        ''' Adds a new FOSBand carrying the given band's colour and polygon to FOSBandPolygons. That
        ''' list is not saved and is created in this class only by CalculateFOSBands, so that method
        ''' must have run first or this call meets a Nothing list.
        ''' </summary>
        Public Sub AddFOSBandPolygon(FOSBandData As FOSBand)
            Dim FOSDataToAdd As New FOSBand
            FOSDataToAdd.FOSBandColor = FOSBandData.FOSBandColor
            FOSDataToAdd.FOSBandPolygon = FOSBandData.FOSBandPolygon
            FOSBandPolygons.Add(FOSDataToAdd)
        End Sub

        Public modelID As String
        Public SlipSurfaceType As Constant.SLIP_TYPE
        Public TotalTrialSlipSurfaces As Integer
        Public AutoWeakSurfaces As New System.Collections.Generic.List(Of WeakSurface)

        ''' <summary>
        ''' Stored as an untyped ArrayList; XmlArrayItem tells the serializer each element is a
        ''' OneFeature written as a W element, so items of other types are not expected here.
        ''' </summary>
        <XmlArrayItem("W", GetType(OneFeature))> <XmlArray("WaterTables_2D")>
        Public WaterTableLineList As ArrayList

        <XmlArrayItem("W", GetType(OneFeature))> <XmlArray("WaterTables_2D_Final")>
        Public WaterTableLineList_Final As ArrayList

        <XmlArrayItem("P", GetType(OneFeature))> <XmlArray("PiezoLines_2D")>
        Public PiezolineList As ArrayList

        'tension crack
        Public TensionCracks As Slope_DEF.TensionCrack
        Public TensionCracks_3D As Slope_DEF.Tension_Crack_3D
        Public ShowTensionCracks As Boolean

        ' 3D analysis option 
        Public SolverOption As Constant.SOLVER_3D_OPTION

        'SolrotorChildInfo
        Public SolrotorChildInfo As SYMENIA.SOLROTOR.ChildInfo = Nothing
        Public ShowNonFosSolrotorLines As Boolean = True

        'Load Options
        Public showLineLoad As Boolean = True
        Public ShowDistbutedLoad As Boolean = True

        Public ShowCalculatedWT As Boolean = True
        Public ShowFosLabel As Boolean = True
        Public FosDecimals As Integer = 3
        Public ShowPFLabel As Boolean = False
        ''' <summary>
        ''' Derived by CalculateFOSBands from the visible slips, so it is kept out of the XML and is
        ''' Nothing until that method runs.
        ''' </summary>
        <XmlIgnore>
        Public FOSBandPolygons As List(Of FOSBand)

        Public SelectedSlipSurfaceLineStroke As New CADDEF.LINE_STROKE(2, CADDEF.SYMENIA_LINE_STYLE.SOLID, Drawing.Color.DarkBlue)

        Public SlopeDirection As Constant.SLOPE_DIRECTION = Constant.SLOPE_DIRECTION.Left_To_Right

        ''' <summary>
        ''' The full list of trial slips for every method and iteration; each slip carries its own
        ''' MethodIndex and IterationIndex, and the filters below keep only those matching the
        ''' current display choice.
        ''' </summary>
        <XmlArray("All_Slip_Surfaces")> <XmlArrayItem("S", GetType(Slope_DEF.OneSlipSurface))>
        Public AllSlipSurfaceList As New List(Of Slope_DEF.OneSlipSurface)

        <XmlArray("Critical_Slip_Surfaces")> <XmlArrayItem("CS", GetType(Slope_DEF.OneSlipSurface))>
        Public CriticalSlipSurfaceList As New List(Of Slope_DEF.OneSlipSurface)

        ''' <summary>
        ''' Untyped list of SlidingMass2D read through GetCurrentCriticalMass, which indexes it by
        ''' method position plus method count times iteration, so its order must follow
        ''' methodIndexList.
        ''' </summary>
        <XmlArray("Critical_Masses")> <XmlArrayItem("M", GetType(SlidingMass2D))>
        Public CriticalMassList As New ArrayList

        ''' <summary>
        ''' FoS_Grid entries that SetDataMaxFs scans cell by cell over Grid_nx by Grid_ny.
        ''' </summary>
        <XmlArray("FoS_Grid")> <XmlArrayItem("F", GetType(Slope_DEF.FoS_Grid))>
        Public FoSGridList As New ArrayList

        <XmlArray("FoS_Slip")> <XmlArrayItem("S", GetType(Slope_DEF.FoS_Rmin))>
        Public FoSMinSlipList As New List(Of Slope_DEF.FoS_Rmin)

        ''' <summary>
        ''' Selected slip indices; ClearSelectedSlips empties it and tolerates it being Nothing
        ''' after loading.
        ''' </summary>
        <XmlArray("Selected_Slip")> <XmlArrayItem("S", GetType(Integer))>
        Public SeletectedSlipSurface As New List(Of Integer)

        ''' <summary>
        ''' The analysed methods in result order. Its Count is the stride between iterations in
        ''' every flat result index, and positions in it are what MethodIndexInAvailableList
        ''' returns.
        ''' </summary>
        <XmlArray("Methods")> <XmlArrayItem("M", GetType(Constant.METHOD_INDEX))>
        Public methodIndexList As New ArrayList

        ' analysis method
        Private _FOSAnalysisMethod As List(Of List(Of Slope_DEF.MF_FoS))
        ''' <summary>
        ''' Both accessors cut the list to Constant.TotalMethodNumber entries by removing the excess
        ''' from the end. The setter shortens the caller's own list before storing it, and even
        ''' reading the property can change the stored list. The getter assumes the backing list
        ''' exists, which both constructors ensure.
        ''' </summary>
        Public Property FOSAnalysisMethod As List(Of List(Of Slope_DEF.MF_FoS))
            Get
                If _FOSAnalysisMethod.Count > Constant.TotalMethodNumber Then
                    _FOSAnalysisMethod.RemoveRange(Constant.TotalMethodNumber, _FOSAnalysisMethod.Count - Constant.TotalMethodNumber)
                End If
                Return _FOSAnalysisMethod
            End Get
            Set(value As List(Of List(Of Slope_DEF.MF_FoS)))
                If value.Count > Constant.TotalMethodNumber Then
                    value.RemoveRange(Constant.TotalMethodNumber, value.Count - Constant.TotalMethodNumber)
                End If

                _FOSAnalysisMethod = value
            End Set

        End Property


        Public Rotation3DFOS_List As List(Of Slope_DEF.Rotation_FoS)

        Public IterationValueList As List(Of Single)

        <XmlIgnore()> Public blnHaveConvergentSolution As List(Of List(Of Boolean))

        Public SearchGrid As Slope_DEF.Grid
        ''' <summary>
        ''' Grid_nx and Grid_ny bound the 2D centre-grid scan in SetDataMaxFs. Grid_pvertex holds
        ''' the grid points and is saved through XMLGrid_pvertex, because XmlSerializer cannot write
        ''' two-dimensional arrays.
        ''' </summary>
        Public Grid_nx As Integer
        Public Grid_ny As Integer
        <XmlIgnore()> Public Grid_pvertex(,) As SIMPLE_2D_POINT_D

        ''' <summary>
        ''' Method whose results are displayed; SAFE makes SynchronizeSlipSurfaceColorMap do
        ''' nothing.
        ''' </summary>
        Public methodIndex_To_Show As Constant.METHOD_INDEX

        ''' <summary>
        ''' Backing field for iterationIndex_To_Show; the property setter turns negative values into
        ''' 0.
        ''' </summary>
        Private _iterationIndex_To_Show As Integer = 0
        ''' <summary>
        ''' Filter settings together with the visible-slip lists derived from them; created here so
        ''' display queries can read it before any settings are loaded.
        ''' </summary>
        Public ShowSlipSurfaceSettings As New FilterSlipSurfaceSettings
        Public ShowCriticalSlipSurface As Boolean = True

        Public ShowAngleAndRadius As Boolean = False
        ' critical slip surface
        Public RainbowForCriticalSlipSurface As Boolean = True
        Public CriticalSlipSurfaceLineStroke As CADDEF.LINE_STROKE
        Public ShowDetailsInLegend As Boolean = True

        'Seismic
        Public Seismic_DisplacementCalculationUsed As Boolean = False
        Public Seismic_KyCalculationUsed As Boolean = False
        Public ShowLiquefactionTrigger As Boolean = True
        Public LiquefactionLineStroke As CADDEF.LINE_STROKE

        'liquefaction
        Public waterTableLayerInfo As SVSBEMesh.WaterTableContourLine

        Public ShowMinimumSlipSurface As Boolean = True

        Public ShowSlices As Boolean = False
        Private _sliceBackgroundColor As Color = Color.White
        ''' <summary>
        ''' Color is kept out of the XML and round-trips as text through XmlSliceBackgroundColor.
        ''' </summary>
        <XmlIgnore()>
        Public Property SliceBackgroundColor As Color
            Get
                Return _sliceBackgroundColor
            End Get
            Set(value As Color)
                _sliceBackgroundColor = value
            End Set
        End Property

        ''' <summary>
        ''' Serialization proxy for SliceBackgroundColor. Both properties share one backing field,
        ''' so setting either changes the other, with SVSXMLHelper converting on each read and
        ''' write.
        ''' </summary>
        <XmlElement("SliceBackgroundColor")>
        Public Property XmlSliceBackgroundColor As String
            Get
                Return SVSXMLHelper.SerializeColor(_sliceBackgroundColor)
            End Get
            Set(value As String)
                _sliceBackgroundColor = SVSXMLHelper.DeserializeColor(value)
            End Set
        End Property

        ''' <summary>
        ''' Starting key of the line template for slice lines; SYMENIAValidate swaps it for the key
        ''' of a newly added template copy when IsTemplateKeyCustom rejects it.
        ''' </summary>
        Private _sliceLineKey As Integer = 380
        Public Property SliceLineKey As Integer
            Get
                Return _sliceLineKey
            End Get
            Set(value As Integer)
                _sliceLineKey = value
            End Set
        End Property

        ''' <summary>
        ''' Same handling as the slice line key, for the highlight line template.
        ''' </summary>
        Private _sliceHighlightLineKey As Integer = 379
        Public Property SliceHighlightLineKey As Integer
            Get
                Return _sliceHighlightLineKey
            End Get
            Set(value As Integer)
                _sliceHighlightLineKey = value
            End Set
        End Property

        ''' <summary>
        ''' Same handling as the slice line key, for the arrow line template.
        ''' </summary>
        Private _sliceArrowLineKey As Integer = 378
        Public Property SliceArrowLineKey As Integer
            Get
                Return _sliceArrowLineKey
            End Get
            Set(value As Integer)
                _sliceArrowLineKey = value
            End Set
        End Property

        ''' <summary>
        ''' Same handling as the slice line key, but for a font template.
        ''' </summary>
        Private _sliceFontKey As Integer = 399
        Public Property SliceFontKey As Integer
            Get
                Return _sliceFontKey
            End Get
            Set(value As Integer)
                _sliceFontKey = value
            End Set
        End Property

        'User-Desired Start Boolean
        Public blnApplyRapidDrawDown As Boolean = False
        'Drawdown distance: Maximum, or halfway?
        Public blnApplyRapidDrawDownDistance As Boolean = False
        'Also structured as a double to hold exact input intended by user.
        Public sngRapidDrawDownDistance As Double = 0
        '1. Maximum: Stated flowing toe
        '2. Halfway horizontally: (max x - minx) /2

        Public FoSContourSetting As New FoSContourSettings()

        ''' <summary>
        ''' Prepares the FoS contour range and levels for every displayed method except SAFE, then
        ''' binds the settings to their contour template.
        ''' </summary>
        Public Sub SynchronizeSlipSurfaceColorMap(svDataSource As SYMENIAFrontEndModelSource, viewTemplate As LanroRenTemplate)
            If methodIndex_To_Show <> Constant.METHOD_INDEX.SAFE Then
                ' A minimum above the maximum means no data range has been stored yet, so
                ' SetDataMaxFs rescans the results.
                If FoSContourSetting.DataMinValue > FoSContourSetting.DataMaxValue Then
                    SetDataMaxFs(svDataSource)
                End If

                ' Levels are built only while blnMaxValueSet is False. SetMaxFs sets it, so later
                ' calls keep the existing levels.
                If Not FoSContourSetting.blnMaxValueSet Then SetMaxFs(viewTemplate)

                ' The template lookup and sync run under a lock on the view template, serialising
                ' them with other code that locks the same object.
                SyncLock viewTemplate
                    Dim contourTemplate As ContourTemplate = viewTemplate.AllContourTemplates.ItemByKey(FoSContourSetting.ContourTemplateKey)
                    FoSContourSetting.SynchronizeFromTemplate(contourTemplate)
                End SyncLock
            End If
        End Sub

        ''' <summary>
        ''' Finds the smallest and largest factor of safety across the result sources for the
        ''' model's system type and stores them as the contour data range. Only values from 0 to 6
        ''' inclusive count: values 7.5, 1.2 and 0.8 give a range of 0.8 to 1.2, with 7.5 ignored.
        ''' The Newmark displacement flag is passed through to the grid lookups.
        ''' </summary>
        Public Sub SetDataMaxFs(svDataSource As SYMENIAFrontEndModelSource)
            Dim blnDisplacement As Boolean = svDataSource.IsEVNERANewmarkDisplacementEnabled

            'grid analysis
            Dim aFoS_Rmin As Slope_DEF.FoS_Rmin

            Dim sngTempFS As Double
            ' Both bounds start inverted so the first in-range value sets both. If nothing falls
            ' in range they stay inverted, and the final guard leaves the stored range unchanged.
            Dim sngMinFos As Double = Double.MaxValue
            Dim sngMaxFos As Double = Double.MinValue

            Dim Soil_3d_Grid As Slope_DEF.FoS_Grid_3D

            ' The three grid branches are exclusive. 2D scans FoSGridList, while 3D uses
            ' Rotation3DFOS_List when rotation is enabled and otherwise FoSGrid3DList.
            If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso FoSGridList IsNot Nothing Then
                For j As Integer = 0 To FoSGridList.Count - 1
                    Dim SoilGrid As Slope_DEF.FoS_Grid = FoSGridList(j)

                    For iMethod As Integer = 0 To methodIndexList.Count - 1
                        For ix As Integer = 0 To Grid_nx - 1
                            For iy As Integer = 0 To Grid_ny - 1
                                ' Filtering is off, so the call always returns True and serves
                                ' only to fetch the cell's minimum into aFoS_Rmin.
                                If Get_CenterGridMinFoS(SoilGrid, DirectCast(methodIndexList(iMethod), Constant.METHOD_INDEX), blnDisplacement, ix, iy, aFoS_Rmin, False) Then
                                    sngTempFS = aFoS_Rmin.bjs

                                    ' The 0 to 6 check already holds here, so Math.Min and
                                    ' Math.Max leave the value unchanged; anything outside that
                                    ' range is skipped entirely.
                                    If sngMaxFos < sngTempFS AndAlso sngTempFS >= 0 AndAlso sngTempFS <= 6 Then
                                        sngMaxFos = Math.Min(sngTempFS, 6)
                                    End If
                                    If sngMinFos > sngTempFS AndAlso sngTempFS >= 0 AndAlso sngTempFS <= 6 Then
                                        sngMinFos = Math.Max(sngTempFS, 0)
                                    End If
                                End If
                            Next
                        Next
                    Next ' iMethod
                Next ' j
            ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso svDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationEnabled AndAlso Rotation3DFOS_List IsNot Nothing Then
                For iter As Integer = 0 To Rotation3DFOS_List.Count - 1
                    Dim FS_3d_Info As Slope_DEF.Rotation_FoS
                    FS_3d_Info = Rotation3DFOS_List(iter)

                    For iMethod As Integer = 0 To methodIndexList.Count - 1
                        ' Rotation results hold one factor per method, read directly for each
                        ' analysed method.
                        sngTempFS = FS_3d_Info.MF_FOS.Get_FoS(DirectCast(methodIndexList(iMethod), Constant.METHOD_INDEX))

                        If sngMaxFos < sngTempFS AndAlso sngTempFS >= 0 AndAlso sngTempFS <= 6 Then
                            sngMaxFos = Math.Min(sngTempFS, 6)
                        End If
                        If sngMinFos > sngTempFS AndAlso sngTempFS >= 0 AndAlso sngTempFS <= 6 Then
                            sngMinFos = Math.Max(sngTempFS, 0)
                        End If
                    Next
                Next
            ElseIf svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso FoSGrid3DList IsNot Nothing Then
                For j As Integer = 0 To FoSGrid3DList.Count - 1
                    Soil_3d_Grid = FoSGrid3DList(j)

                    For iMethod As Integer = 0 To methodIndexList.Count - 1
                        ' The 3D centre grid is scanned with the point counts of the front-end 3D
                        ' slope model, not with Grid_nx and Grid_ny.
                        For iy As Integer = 0 To svDataSource.slpSlope3D.Centergrid.PointNumY - 1
                            For ix As Integer = 0 To svDataSource.slpSlope3D.Centergrid.PointNumX - 1
                                For iz As Integer = 0 To svDataSource.slpSlope3D.Centergrid.PointNumZ - 1
                                    If Get_CenterGridMinFoS_3D(Soil_3d_Grid, DirectCast(methodIndexList(iMethod), Constant.METHOD_INDEX),
                                                               blnDisplacement, ix, iy, iz, aFoS_Rmin, False) Then

                                        sngTempFS = aFoS_Rmin.bjs

                                        If sngMaxFos < sngTempFS AndAlso sngTempFS >= 0 AndAlso sngTempFS <= 6 Then
                                            sngMaxFos = Math.Min(sngTempFS, 6)
                                        End If
                                        If sngMinFos > sngTempFS AndAlso sngTempFS >= 0 AndAlso sngTempFS <= 6 Then
                                            sngMinFos = Math.Max(sngTempFS, 0)
                                        End If

                                    End If
                                Next 'iz
                            Next 'ix                            
                        Next 'iy
                    Next
                Next
            End If

            ' Individual 2D slips add their factor only when ValidFOS is set; in 3D the 3D slip
            ' list below is used instead.
            If svDataSource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso AllSlipSurfaceList IsNot Nothing Then
                For Each slpSurface As Slope_DEF.OneSlipSurface In AllSlipSurfaceList
                    If slpSurface.ValidFOS Then
                        sngTempFS = slpSurface.FactorOfSafety

                        If sngMaxFos < sngTempFS AndAlso sngTempFS >= 0 AndAlso sngTempFS <= 6 Then
                            sngMaxFos = Math.Min(sngTempFS, 6)
                        End If
                        If sngMinFos > sngTempFS AndAlso sngTempFS >= 0 AndAlso sngTempFS <= 6 Then
                            sngMinFos = Math.Max(sngTempFS, 0)
                        End If
                    End If
                Next
            End If

            If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso AllSlipSurface3DList IsNot Nothing Then
                For Each slp As Slope_DEF.OneSlipSurface_3D In AllSlipSurface3DList
                    If slp.ValidFOS Then
                        sngTempFS = slp.FactorOfSafety

                        If sngMaxFos < sngTempFS AndAlso sngTempFS >= 0 AndAlso sngTempFS <= 6 Then
                            sngMaxFos = Math.Min(sngTempFS, 6)
                        End If
                        If sngMinFos > sngTempFS AndAlso sngTempFS >= 0 AndAlso sngTempFS <= 6 Then
                            sngMinFos = Math.Max(sngTempFS, 0)
                        End If
                    End If
                Next
            End If

            ' Only descriptors already inside 0..6 are selected, so feeding their minimum and
            ' maximum into the running range covers all of them. The query is deferred: Count, Min
            ' and Max each re-run it over every SolrotorResult entity.
            Dim pDescriptors = (From s In svDataSource.EntityKeys(Of SolrotorResult)().Select(AddressOf svDataSource.GetEntity(Of SolrotorResult))
                                From pDescriptor In s.ValidSortedSlips
                                Where pDescriptor.Fos >= 0 AndAlso pDescriptor.Fos <= 6
                                Select pDescriptor)

            ' SolrotorResult entities contribute in both 2D and 3D, unlike the slip lists above.
            If pDescriptors.Count > 0 Then
                sngTempFS = pDescriptors.Min(Function(s) s.Fos)
                If sngMaxFos < sngTempFS AndAlso sngTempFS >= 0 AndAlso sngTempFS <= 6 Then sngMaxFos = Math.Min(sngTempFS, 6)
                If sngMinFos > sngTempFS AndAlso sngTempFS >= 0 AndAlso sngTempFS <= 6 Then sngMinFos = Math.Max(sngTempFS, 0)

                sngTempFS = pDescriptors.Max(Function(s) s.Fos)
                If sngMaxFos < sngTempFS AndAlso sngTempFS >= 0 AndAlso sngTempFS <= 6 Then sngMaxFos = Math.Min(sngTempFS, 6)
                If sngMinFos > sngTempFS AndAlso sngTempFS >= 0 AndAlso sngTempFS <= 6 Then sngMinFos = Math.Max(sngTempFS, 0)
            End If

            ' Nothing is written when no value was found, so the previous range stays. A single
            ' value gives a zero-width range with minimum equal to maximum.
            If sngMinFos <= sngMaxFos Then
                FoSContourSetting.DataMaxValue = sngMaxFos
                FoSContourSetting.DataMinValue = sngMinFos
            End If
        End Sub

        ''' <summary>
        ''' Builds the FoS contour levels. In use, sngMaxData carries the lower bound and sngMinData
        ''' the upper. A user range from minValue and maxValue is used when its minimum is below its
        ''' maximum, clamped to 0 to 6. Otherwise the data range from SetDataMaxFs is used, and if
        ''' that has zero width or is inverted the range falls back to 0 to 6.
        ''' </summary>
        Public Sub SetMaxFs(viewTemplate As LanroRenTemplate)
            Dim contourTemplate As ContourTemplate

            Dim sngMaxData As Double = FoSContourSetting.minValue
            Dim sngMinData As Double = FoSContourSetting.maxValue
            If sngMaxData >= sngMinData Then
                If FoSContourSetting.DataMinValue < FoSContourSetting.DataMaxValue Then
                    sngMaxData = Math.Max(FoSContourSetting.DataMinValue, 0)
                    sngMinData = Math.Min(FoSContourSetting.DataMaxValue, 6)
                Else
                    sngMaxData = 0
                    sngMinData = 6
                End If
            Else
                sngMaxData = Math.Max(sngMaxData, 0)
                sngMinData = Math.Min(sngMinData, 6)
            End If

            Dim sngMinContourL, sngMaxContourL, delta As Double
            Dim intNumCoutour As Integer
            ' loose_label takes the lower and upper bounds and 24 and fills sngMinContourL,
            ' sngMaxContourL and delta, which the rest of the method relies on.
            loose_label(sngMaxData, sngMinData, 24, sngMinContourL, sngMaxContourL, delta, intNumCoutour)

            Dim intNumCoutour1 As Integer
            Dim iContour As Integer

            ' The level count comes from the step and includes both ends: 0 to 6 with a step of
            ' 0.25 gives 6 / 0.25 + 1 = 25 levels. CInt rounds to the nearest integer, so a
            ' floating-point result such as 24.9999999 still gives 25.
            intNumCoutour1 = CInt((sngMaxContourL - sngMinContourL) / (delta) + 1)

            ' The template sync runs before the new levels are written, so anything it puts in
            ' ContourLevels is overwritten below.
            SyncLock viewTemplate
                contourTemplate = viewTemplate.AllContourTemplates.ItemByKey(FoSContourSetting.ContourTemplateKey)
                FoSContourSetting.SynchronizeFromTemplate(contourTemplate)
            End SyncLock

            Dim tempConoutList(intNumCoutour1 - 1) As Double
            For iContour = 0 To tempConoutList.Length - 1
                ' Levels are spread evenly between the two bounds and rounded to 6 significant
                ' digits, giving 0, 0.25, 0.5 and so on without floating-point tails.
                tempConoutList(iContour) = SVCommon.Algorithms.Miscellaneous.RoundSignificantDigits(sngMinContourL + iContour * (sngMaxContourL - sngMinContourL) / (intNumCoutour1 - 1), 6)
            Next

            FoSContourSetting.ContourLevels = tempConoutList
            FoSContourSetting.SetFoSContourLine()
            ' Marks the levels as built so SynchronizeSlipSurfaceColorMap does not rebuild them on
            ' later calls.
            FoSContourSetting.blnMaxValueSet = True
        End Sub

        ''' <summary>
        ''' Linear search of SoilInfoList for the first soil whose SoilIndex matches. It returns
        ''' Nothing when none does, so callers must check.
        ''' </summary>
        Public Function GetMaterialObject(ByVal materialIndex As Integer) As OneSoil
            Dim Material As OneSoil
            For iMaterial As Integer = 0 To SoilInfoList.Count - 1
                Material = SoilInfoList(iMaterial)
                If Material.SoilIndex = materialIndex Then
                    Return Material
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Matching ignores case by lowering both names with the current culture. If two soils
        ''' differ only in case, the first in the list wins.
        ''' </summary>
        Public Function GetMaterialObject(ByVal materialName As String) As OneSoil
            Dim Material As OneSoil
            For iMaterial As Integer = 0 To SoilInfoList.Count - 1
                Material = SoilInfoList(iMaterial)
                If Material.SoilName.ToLower = materialName.ToLower Then
                    Return Material
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns an empty name, not Nothing, when no soil has the index.
        ''' </summary>
        Public Function GetMaterialName(ByVal materialIndex As Integer) As String
            Dim Material As OneSoil = GetMaterialObject(materialIndex)
            If Not IsNothing(Material) Then
                Return Material.SoilName
            Else
                Return ""
            End If
        End Function

#Region "EvneRa_Methods"

        ''' <summary>
        ''' Each item is saved as a Slip3d element; the queries in this class treat a Nothing list
        ''' as having no 3D results.
        ''' </summary>
        <XmlArrayItem("Slip3d")>
        Public AllSlipSurface3DList As List(Of Slope_DEF.OneSlipSurface_3D)

        ''' <summary>
        ''' Read by GetCurrentCriticalMass and SYMENIAValidate through the same flat
        ''' method-and-iteration index as CriticalMassList.
        ''' </summary>
        Public CriticalMass3DList As List(Of SlidingMass3D)

        Public ActiveColumnContour As ActiveColumnContourSettings

        Public FoSGrid3DList As List(Of Slope_DEF.FoS_Grid_3D)

        ' 3D column method 
        Public SlidingMassExplostionSetting As Slope_DEF.Sliding_Mass_Explosion

        <XmlIgnore()>
        Public All3dSlips As New List(Of Slope_DEF.OneSlipSurface_3D) 'All 3D slip surfaces, meant to mirror AllSlipSurface3DList
        <XmlIgnore()>
        Public All2dSlips As New List(Of Slope_DEF.OneSlipSurface)

        ''' <summary>
        ''' Backing field for UserEntities; Dispose walks it to dispose filled entities, and
        ''' SYMENIAValidate renumbers its keys.
        ''' </summary>
        Private _userEntities As EntityCollection = Nothing
        <XmlArray("Entities")>
        Public Property UserEntities As EntityCollection
            Get
                Return _userEntities
            End Get
            Set(value As EntityCollection)
                _userEntities = value
            End Set
        End Property

        ''' <summary>
        ''' Box around the centre points of matching slips from every list, whether shown or not.
        ''' </summary>
        Public ReadOnly Property ModelGeometricBoundingBox As BoundingBox3d
            Get
                Return GetModelGeometricBoundingBox(True)
            End Get
        End Property

        ''' <summary>
        ''' Same box, limited to the lists the current display settings show.
        ''' </summary>
        Public ReadOnly Property ModelVisibilityBoundingBox As BoundingBox3d
            Get
                Return GetModelGeometricBoundingBox(False)
            End Get
        End Property

        ''' <summary>
        ''' Each source list gets its own fresh 2D box built from slip centre points, not slip
        ''' outlines, using only valid slips of the displayed method and iteration. That box is then
        ''' merged into the 3D result. With includeInvisible True every list is considered, although
        ''' the probability and sensitivity lists still need the matching filter option; with False,
        ''' only lists whose show flag is set count.
        ''' </summary>
        Private Function GetModelGeometricBoundingBox(includeInvisible As Boolean) As BoundingBox3d
            Dim dbb As New BoundingBox3d
            Dim bb As BoundingBox2d

            If includeInvisible OrElse ShowSlipSurfaceSettings.Show Then
                If AllSlipSurfaceList IsNot Nothing AndAlso AllSlipSurfaceList.Count > 0 Then
                    bb = New BoundingBox2d
                    For Each slpSurface As Slope_DEF.OneSlipSurface In AllSlipSurfaceList
                        If slpSurface.ValidFOS AndAlso slpSurface.MethodIndex = methodIndex_To_Show AndAlso slpSurface.IterationIndex = iterationIndex_To_Show Then
                            bb.Combine(slpSurface.centerPoint.X, slpSurface.centerPoint.Y)
                        End If
                    Next

                    dbb.Combine(bb)
                End If
            End If

            If includeInvisible OrElse ShowSlipSurfaceSettings.Show Then
                ' Probability critical slips count only under the PROBABILITY filter option, even
                ' for the geometric box.
                If Probability_CriticalSipSurfaceList IsNot Nothing AndAlso Probability_CriticalSipSurfaceList.Count > 0 AndAlso ShowSlipSurfaceSettings.filterOption = FILTER_SURFACE_OPTIONS.PROBABILITY Then
                    bb = New BoundingBox2d
                    For Each slpSurface As Slope_DEF.OneSlipSurface In Probability_CriticalSipSurfaceList
                        If slpSurface.ValidFOS AndAlso slpSurface.MethodIndex = methodIndex_To_Show AndAlso slpSurface.IterationIndex = iterationIndex_To_Show Then
                            bb.Combine(slpSurface.centerPoint.X, slpSurface.centerPoint.Y)
                        End If
                    Next

                    dbb.Combine(bb)
                End If
            End If

            If includeInvisible OrElse ShowSlipSurfaceSettings.Show Then
                ' Sensitivity results add the critical slips of every result entry, and only under
                ' the SENSITIVITY filter option.
                If SensitivityResultsList IsNot Nothing AndAlso SensitivityResultsList.Count > 0 AndAlso ShowSlipSurfaceSettings.filterOption = FILTER_SURFACE_OPTIONS.SENSITIVITY Then
                    bb = New BoundingBox2d
                    For Each sensitivityResult As Slope_DEF.Sensitivity_Results In SensitivityResultsList
                        For Each slpSurface As Slope_DEF.OneSlipSurface In sensitivityResult.CriticalSlipSurfaceList
                            If slpSurface.ValidFOS AndAlso slpSurface.MethodIndex = methodIndex_To_Show AndAlso slpSurface.IterationIndex = iterationIndex_To_Show Then
                                bb.Combine(slpSurface.centerPoint.X, slpSurface.centerPoint.Y)
                            End If
                        Next
                    Next

                    dbb.Combine(bb)
                End If
            End If

            ' Critical slips follow ShowCriticalSlipSurface rather than the general slip show
            ' flag.
            If includeInvisible OrElse ShowCriticalSlipSurface Then
                If CriticalSlipSurfaceList IsNot Nothing AndAlso CriticalSlipSurfaceList.Count > 0 Then
                    bb = New BoundingBox2d
                    For Each slpSurface As Slope_DEF.OneSlipSurface In CriticalSlipSurfaceList
                        If slpSurface.ValidFOS AndAlso slpSurface.MethodIndex = methodIndex_To_Show AndAlso slpSurface.IterationIndex = iterationIndex_To_Show Then
                            bb.Combine(slpSurface.centerPoint.X, slpSurface.centerPoint.Y)
                        End If
                    Next

                    dbb.Combine(bb)
                End If
            End If

            If includeInvisible OrElse ShowSlipSurfaceSettings.Show Then
                ' 3D slips contribute only the X and Y of their centres, through a 2D box.
                If AllSlipSurface3DList IsNot Nothing AndAlso AllSlipSurface3DList.Count > 0 Then
                    bb = New BoundingBox2d
                    For Each slpSurface_3D As Slope_DEF.OneSlipSurface_3D In AllSlipSurface3DList
                        If slpSurface_3D.ValidFOS AndAlso slpSurface_3D.MethodIndex = methodIndex_To_Show AndAlso slpSurface_3D.IterationIndex = iterationIndex_To_Show Then
                            bb.Combine(slpSurface_3D.centerPoint.X, slpSurface_3D.centerPoint.Y)
                        End If
                    Next

                    dbb.Combine(bb)
                End If
            End If

            Return dbb
        End Function

        ''' <summary>
        ''' Picks the critical mass for a method position in the displayed iteration, at position
        ''' plus method count times iteration: with three methods, iteration 2 and position 1 this
        ''' is 1 + 3 × 2 = 7. Returns Nothing when the list is missing or too short. The result is a
        ''' SlidingMass2D in 2D and a SlidingMass3D in 3D.
        ''' </summary>
        Public Function GetCurrentCriticalMass(mIndex As Integer) As Object
            Dim index As Integer = mIndex + methodIndexList.Count * iterationIndex_To_Show
            If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                If CriticalMass3DList Is Nothing OrElse CriticalMass3DList.Count <= index Then
                    Return Nothing
                End If

                Return CriticalMass3DList(index)
            Else
                If CriticalMassList IsNot Nothing AndAlso CriticalMassList.Count > index Then
                    Return DirectCast(CriticalMassList(index), SlidingMass2D)
                End If

                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' A membership test against the list UpdateVisibleSlips built, so it reflects the filter
        ''' only as of that method's last run; with the show flag off every slip is hidden.
        ''' </summary>
        Public Function IsSlipVisible(slip As Slope_DEF.OneSlipSurface) As Boolean
            If Not ShowSlipSurfaceSettings.Show Then
                Return False
            Else
                Return ShowSlipSurfaceSettings.slipsToShow.Contains(slip)
            End If
        End Function

        Public Function IsSlipVisible(slip As Slope_DEF.OneSlipSurface_3D) As Boolean
            If Not ShowSlipSurfaceSettings.Show Then
                Return False
            Else
                Return ShowSlipSurfaceSettings.slips3dToShow.Contains(slip)
            End If
        End Function

        ''' <summary>
        ''' Tests a 3D slip, by its position in AllSlipSurface3DList, against the current filter.
        ''' ApplyToAll skips the method match, but the iteration must still match. LESS_THAN and
        ''' FROM_TO use exclusive bounds, so with FROM_TO 1.0 to 1.5 a slip at exactly 1.5 fails.
        ''' Options without a case, such as PROBABILITY, return False.
        ''' </summary>
        Public Function Slip3DPassesFilter(index As Integer) As Boolean
            If AllSlipSurface3DList Is Nothing OrElse index < 0 OrElse index >= AllSlipSurface3DList.Count Then
                Return False
            End If

            Dim slip As Slope_DEF.OneSlipSurface_3D = AllSlipSurface3DList(index)
            If ShowSlipSurfaceSettings.ApplyToAll OrElse slip.MethodIndex = methodIndex_To_Show Then
                If slip.IterationIndex = iterationIndex_To_Show Then
                    Select Case ShowSlipSurfaceSettings.filterOption
                        Case FILTER_SURFACE_OPTIONS.ALL
                            Return slip.ValidFOS
                        Case FILTER_SURFACE_OPTIONS.LESS_THAN
                            Return slip.ValidFOS AndAlso slip.FactorOfSafety < ShowSlipSurfaceSettings.lessThan
                        Case FILTER_SURFACE_OPTIONS.FROM_TO
                            Return slip.ValidFOS AndAlso slip.FactorOfSafety > ShowSlipSurfaceSettings.sngFrom AndAlso slip.FactorOfSafety < ShowSlipSurfaceSettings.sngTo
                        Case FILTER_SURFACE_OPTIONS.NUMBERS
                            ' NUMBERS compares the slip's list position, not any index stored on
                            ' the slip.
                            Return slip.ValidFOS AndAlso ShowSlipSurfaceSettings.lstSlipSurfaceIndex.Contains(index)
                        ' NON_CONVERGE shows only slips without a valid factor, while
                        ' ALL_INCLUDING_NON_CONVERGED passes every slip of the matching method and
                        ' iteration.
                        Case FILTER_SURFACE_OPTIONS.NON_CONVERGE
                            Return Not slip.ValidFOS
                        Case FILTER_SURFACE_OPTIONS.ALL_INCLUDING_NON_CONVERGED
                            Return True
                    End Select
                End If
            End If

            slip = Nothing
            Return False
        End Function

        ''' <summary>
        ''' True only when slips are shown, the index is in range, the slip matches the displayed
        ''' method (or ApplyToAll) and iteration, and the filter option is PROBABILITY. The slip's
        ''' own factor is not tested.
        ''' </summary>
        Public Function ShowProbabilitySlipSurface(index As Integer) As Boolean
            If Not ShowSlipSurfaceSettings.Show OrElse Probability_CriticalSipSurfaceList Is Nothing OrElse index < 0 OrElse index >= Probability_CriticalSipSurfaceList.Count Then
                Return False
            End If

            Dim slip As Slope_DEF.OneSlipSurface = DirectCast(Probability_CriticalSipSurfaceList(index), Slope_DEF.OneSlipSurface)
            If ShowSlipSurfaceSettings.ApplyToAll OrElse slip.MethodIndex = methodIndex_To_Show Then
                If slip.IterationIndex = iterationIndex_To_Show Then
                    Return ShowSlipSurfaceSettings.filterOption = FILTER_SURFACE_OPTIONS.PROBABILITY
                End If
            End If

            slip = Nothing
            Return False
        End Function

        ''' <summary>
        ''' Same rule for sensitivity results: index selects the result entry and index2 a critical
        ''' slip inside it. Only index is range-checked here, so callers must keep index2 within
        ''' that entry's list.
        ''' </summary>
        Public Function ShowSensitivitySlipSurface(index As Integer, index2 As Integer) As Boolean
            If Not ShowSlipSurfaceSettings.Show OrElse SensitivityResultsList Is Nothing OrElse index < 0 OrElse index >= SensitivityResultsList.Count Then
                Return False
            End If

            Dim slip As Slope_DEF.OneSlipSurface = DirectCast(SensitivityResultsList(index), Slope_DEF.Sensitivity_Results).CriticalSlipSurfaceList(index2)
            If ShowSlipSurfaceSettings.ApplyToAll OrElse slip.MethodIndex = methodIndex_To_Show Then
                If slip.IterationIndex = iterationIndex_To_Show Then
                    Return ShowSlipSurfaceSettings.filterOption = FILTER_SURFACE_OPTIONS.SENSITIVITY
                End If
            End If

            slip = Nothing
            Return False
        End Function

        ''' <summary>
        ''' Returns the keys of SolrotorResult entities whose selection was cleared, so only those need
        ''' redrawing. Entities with no selected slips are left untouched and not reported.
        ''' </summary>
        Public Function ClearSelectedSlips(feDataSrc As SYMENIAFrontEndModelSource) As HashSet(Of Integer)
            ' The null-conditional call lets this run when the saved selection list is Nothing.
            SeletectedSlipSurface?.Clear()
            Dim changedKeys As New HashSet(Of Integer)
            For Each solrotor As SolrotorResult In feDataSrc.GetEntities(Of SolrotorResult)()
                If solrotor.SelectedSlips.Count > 0 Then
                    solrotor.SelectedSlips.Clear()
                    ' Also clears the entity's whole-object selection, so it is drawn as
                    ' unselected.
                    solrotor.Selected(GeneralDEF.SelectionMode.EntireObject, 0) = False
                    changedKeys.Add(solrotor.Key)
                End If
            Next
            Return changedKeys
        End Function

        ''' <summary>
        ''' Rebuilds the visible-slip lists from AllSlipSurfaceList or AllSlipSurface3DList. When
        ''' FiltersFromExcel is set, the lists are left as they are. Otherwise both lists are
        ''' cleared first, so the early return when no slip list exists leaves nothing visible.
        ''' </summary>
        Public Sub UpdateVisibleSlips()
            If ShowSlipSurfaceSettings IsNot Nothing AndAlso Not ShowSlipSurfaceSettings.FiltersFromExcel Then
                ShowSlipSurfaceSettings.slipsToShow.Clear()
                ShowSlipSurfaceSettings.slips3dToShow.Clear()
                Dim settings As FilterSlipSurfaceSettings = ShowSlipSurfaceSettings
                ' NUMBERS caps the count at NumberOfSlipSurfaces and the other options are
                ' uncapped; the smaller of that cap and displayLimit is taken. With displayLimit
                ' 50 and NumberOfSlipSurfaces 10 under NUMBERS, the 10 lowest-factor passing slips
                ' are kept in the usual ordering.
                Dim maxCount As Integer = If(settings.filterOption = FILTER_SURFACE_OPTIONS.NUMBERS, settings.NumberOfSlipSurfaces, Integer.MaxValue)

                If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso AllSlipSurface3DList IsNot Nothing Then
                    AllSlipSurface3DList.Where(Function(s) ShowSlipSurfaceSettings.Slip3dPassesFilter(s, methodIndex_To_Show, iterationIndex_To_Show)) _
                        .OrderBy(Function(s) s.FactorOfSafety) _
                        .Take(Math.Min(maxCount, settings.displayLimit)) _
                        .ToList() _
                        .ForEach(Sub(s) ShowSlipSurfaceSettings.slips3dToShow.Add(s))
                ElseIf AllSlipSurfaceList IsNot Nothing AndAlso Seismic_DisplacementCalculationUsed Then
                    ' When seismic displacement results are used, 2D slips are ordered from the
                    ' highest FactorOfSafety down, so the cap keeps the largest values; otherwise,
                    ' as in 3D, the smallest come first.
                    AllSlipSurfaceList.Where(Function(s) ShowSlipSurfaceSettings.SlipPassesFilter(s, methodIndex_To_Show, iterationIndex_To_Show)) _
                        .OrderByDescending(Function(s) s.FactorOfSafety) _
                        .Take(Math.Min(maxCount, settings.displayLimit)) _
                        .ToList() _
                        .ForEach(Sub(s) ShowSlipSurfaceSettings.slipsToShow.Add(s))
                ElseIf AllSlipSurfaceList IsNot Nothing Then
                    AllSlipSurfaceList.Where(Function(s) ShowSlipSurfaceSettings.SlipPassesFilter(s, methodIndex_To_Show, iterationIndex_To_Show)) _
                        .OrderBy(Function(s) s.FactorOfSafety) _
                        .Take(Math.Min(maxCount, settings.displayLimit)) _
                        .ToList() _
                        .ForEach(Sub(s) ShowSlipSurfaceSettings.slipsToShow.Add(s))
                Else
                    Return
                End If

                ' The logged count is that of the 2D list.
                _logger.Debug("Updated slip surface visibility: {0} are visible.", ShowSlipSurfaceSettings.slipsToShow.Count)
            End If
        End Sub

        ''' <summary>
        ''' Builds coloured FoS band polygons for 2D back-end display when ShowFOSBands is set. Each
        ''' band's area is the union of the visible slips whose factor lies in the band, intersected
        ''' with the union of the model's region outlines, and only the first resulting polygon is
        ''' kept for each band. FOSBandPolygons is replaced at the start, so an early exit leaves it
        ''' empty.
        ''' </summary>
        Public Sub CalculateFOSBands(datasource As SYMENIAFrontEndModelSource)
            If datasource.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION AndAlso Not GlobalSettings.IsFrontEnd AndAlso ShowSlipSurfaceSettings.ShowFOSBands Then
                FOSBandPolygons = New List(Of FOSBand)
                If ShowSlipSurfaceSettings IsNot Nothing Then
                    Dim contourLevels As List(Of Double) = FoSContourSetting.GetContourLevelsAsList()
                    Dim levelsPerBand As Integer = CInt(contourLevels.Count / ShowSlipSurfaceSettings.NumberFOSBands)

                    Dim regionPolygons As New List(Of Polygon2d)
                    ' Only the first polygon of each region forms the outline. Each entry must be
                    ' a OneRegion whose first polygon is a OneRegionPolygon, or the casts fail.
                    For iRegion As Integer = 0 To datasource.RegionInfoList.Count - 1
                        Dim region As OneRegion = DirectCast(datasource.RegionInfoList(iRegion), OneRegion)
                        regionPolygons.Add(DirectCast(region.PolygonList(0), OneRegionPolygon).ToPolygon2d())
                    Next
                    Dim modelOutline As List(Of Polygon2d) = Clipper2D.MakePolygonUnion(regionPolygons, False, True)

                    ' There must be fewer requested bands than contour levels; otherwise the user
                    ' is warned and no bands are built.
                    If ShowSlipSurfaceSettings.NumberFOSBands >= contourLevels.Count Then
                        MessageBox.Show("More bands requested than available in the Contour Level Legend", "FOS Bands", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If

                    ' Each band runs from its own boundary in FOSBands to the next one, and the
                    ' last band runs to the highest factor among visible slips. With boundaries
                    ' 1.0, 1.3 and 1.5 and a visible maximum of 2.4, the bands are 1.0 to 1.3, 1.3
                    ' to 1.5 and 1.5 to 2.4.
                    For iBand As Integer = 0 To ShowSlipSurfaceSettings.FOSBands.Count - 1
                        Dim bandSlipPolygons As New List(Of Polygon2d)
                        Dim bandMin As Single
                        Dim bandMax As Single
                        bandMin = ShowSlipSurfaceSettings.FOSBands(iBand)
                        If iBand < ShowSlipSurfaceSettings.FOSBands.Count - 1 Then
                            bandMax = ShowSlipSurfaceSettings.FOSBands(iBand + 1)
                        Else
                            ' Max throws on an empty sequence, so the last band needs at least one
                            ' visible slip.
                            bandMax = ShowSlipSurfaceSettings.slipsToShow.Max(Function(f) f.FactorOfSafety)
                        End If
                        ' Both ends are inclusive, so a slip at exactly 1.3 falls into two
                        ' adjacent bands. The query is deferred and is evaluated again by every
                        ' Count call below.
                        Dim bandSlips As IEnumerable(Of Slope_DEF.OneSlipSurface) = ShowSlipSurfaceSettings.slipsToShow.Where(Function(f) f.FactorOfSafety >= bandMin AndAlso f.FactorOfSafety <= bandMax)

                        _progress = 1
                        _progressMessage = "Compiling Slips Surfaces for Band: " & CStr(iBand + 1)
                        RunProgressCallback()

                        Dim slipCount As Integer = 1
                        For Each slip As Slope_DEF.OneSlipSurface In bandSlips
                            Dim slipSegments As New Polygon3d
                            GetSlipSurfaceLineSegments(slip, slipSegments)
                            bandSlipPolygons.Add(slipSegments.ToPolygon2d())
                            ' Reports the share of this band's slips processed: with four slips
                            ' the reports are 25, 50, 75 and 100. Each Count call re-runs the
                            ' filter over slipsToShow.
                            _progress = CInt(slipCount / bandSlips.Count() * 100)
                            RunProgressCallback()
                            slipCount += 1
                        Next

                        _progressMessage = "Assembling Band from Slips for Band: " & CStr(iBand + 1)
                        RunProgressCallback()

                        ' Overlapping slip outlines are merged first, so the band covers every
                        ' point inside any of its slip polygons.
                        Dim bandUnion As List(Of Polygon2d) = Clipper2D.MakePolygonUnion(bandSlipPolygons, True, True)
                        If bandUnion IsNot Nothing Then
                            ' The model outline is the subject with non-zero filling and the
                            ' merged slips are the clip with even-odd filling; their intersection
                            ' keeps only band area inside the model.
                            Dim clipper As New Clipper2D(True, PolyFillType.pftNonZero, PolyFillType.pftEvenOdd)
                            clipper.Subjects.AddRange(modelOutline)
                            clipper.Clips.AddRange(bandUnion)
                            Dim bandPolygons As List(Of Polygon2d) = clipper.SetOperation(ClipType.ctIntersection, 0)
                            ' A band with an empty intersection adds nothing, so FOSBandPolygons
                            ' can hold fewer entries than there are bands, and its positions need
                            ' not match band numbers.
                            If bandPolygons.Count > 0 Then
                                Dim band As New FOSBand
                                ' FOSBandColours must have an entry for every band index.
                                band.FOSBandColor = ShowSlipSurfaceSettings.FOSBandColours(iBand).LineColor
                                band.FOSBandPolygon = bandPolygons(0).ToPolygon3d()
                                AddFOSBandPolygon(band)
                            End If
                        End If
                    Next
                End If
            End If
        End Sub

        Public sliceLine_Weight As Slope_DEF.LINE_2D 'Weigth of the slice
        Public sliceLine_LeftNormal As Slope_DEF.LINE_2D
        Public sliceLine_RightNormal As Slope_DEF.LINE_2D
        Public sliceLine_leftShear As Slope_DEF.LINE_2D
        Public sliceLine_RightShear As Slope_DEF.LINE_2D
        Public sliceLine_BaseShear As Slope_DEF.LINE_2D
        Public sliceLine_BaseNormal As Slope_DEF.LINE_2D
        Public sliceLine_SAFE_base_s As Slope_DEF.LINE_2D
        Public sliceLine_SAFE_base_a As Slope_DEF.LINE_2D
        Public external_load_h As Slope_DEF.LINE_2D
        Public external_load_v As Slope_DEF.LINE_2D
        Public support_load_h As Slope_DEF.LINE_2D
        Public support_load_v As Slope_DEF.LINE_2D

        Public StatisticMethod As Constant.STATISTIC_METHOD
        Public ProbSensiSettings As Slope_DEF.ProbabilityANDSensitivitySettings

        Public SearchMethod As Constant.SEARCH_METHOD

        Public Result_Files_Path As String

        Public SpatialVariabilityType As Constant.SPATIAL_VARIABILITY_TYPE = Constant.SPATIAL_VARIABILITY_TYPE.None

        Public SpatiaVariability As Slope_DEF.SPATIAL_VARIABILITY
        Public RandomFieldSettings As RandomField_Settings
        Public blnShowRFEMContouring As Boolean = True
#Region "Support Info"
        ''' <summary>
        ''' Each support is saved as an S element. The 3D support lists below are filled from the
        ''' front-end 3D model by SYMENIAValidate when they are empty.
        ''' </summary>
        <XmlArray("Support")> <XmlArrayItem("S", GetType(Slope_DEF.SUPPORT))>
        Public SupportList As List(Of Slope_DEF.SUPPORT)
        <XmlArray("supportProperty")> <XmlArrayItem("SP", GetType(Slope_DEF.SUPPORT_PROPERTIES))>
        Public supportPropertyList As List(Of Slope_DEF.SUPPORT_PROPERTIES)
        Public SupportForceInfo As List(Of Slope_DEF.SUPPORT_FORCE_INFO)

        Public ShowSupport As Boolean = True
        Public ShowSupportForce As Boolean = True

        Public SupportList3D As List(Of Slope_DEF.SUPPORT_3D)
        Public SupportPropertyList3D As List(Of Slope_DEF.SUPPORT_PROPERTIES)

#End Region

#End Region

        <XmlElement("FORMAT_BACK_ANALYSIS")>
        Public objBackAnalysisFormat As Slope_DEF.BACK_ANALYSIS_FORMAT

        ' for 3D visualization
        Private _SystemType As GeneralDEF.SYSTEM_TYPE = GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION

        ''' <summary>
        ''' Saved as System_Type_E and defaulting to 2D; GetCurrentCriticalMass and
        ''' UpdateVisibleSlips choose between the 2D and 3D lists by it.
        ''' </summary>
        <XmlElement("System_Type_E")>
        Public Property SystemType As GeneralDEF.SYSTEM_TYPE
            Get
                Return _SystemType
            End Get
            Set(value As GeneralDEF.SYSTEM_TYPE)
                _SystemType = value
            End Set
        End Property

        Dim _autoApply As Boolean = True
        Public Property AutoApply As Boolean
            Get
                Return _autoApply
            End Get
            Set(value As Boolean)
                _autoApply = value
            End Set
        End Property

        Public blnSAFE As Boolean
        Public SAFE_Output As List(Of OUTPUT_DATA_SAFE)


        ' units
        Public unitTime As String
        Public unitLength As String
        Public unitStress As String

        Public unitForce As String
        Public unitMoment As String
        Public unitWeight As String

        ''' <summary>
        ''' Searched by both GetMaterialObject overloads; it is not created here, so it must be set
        ''' before those lookups.
        ''' </summary>
        <XmlArray("Soils")> <XmlArrayItem("Soil", GetType(OneSoil))>
        Public SoilInfoList As List(Of OneSoil)

        ' statistic method

        <XmlArray("SurfaceP_List")>
        <XmlArrayItem("S", GetType(Slope_DEF.OneSlipSurface))>
        Public Probability_CriticalSipSurfaceList As ArrayList

        <XmlArray("SurfaceP_List_3D")>
        <XmlArrayItem("S", GetType(Slope_DEF.OneSlipSurface_3D))>
        Public Probability_CriticalSipSurfaceList_3D As ArrayList

        Public ProbabilityResultsFoS As Slope_DEF.Probability_Results_FOS

        <XmlArray("Sensitivity")>
        <XmlArrayItem("S", GetType(Slope_DEF.Sensitivity_Results))>
        Public SensitivityResultsList As ArrayList

        <XmlArray("SensitivityT")>
        <XmlArrayItem("T", GetType(Slope_DEF.Sensitivity_TwoWay_Results))>
        Public SensitivityResultsTwoWayList As ArrayList

        Public ProbabilityResultsPEM As Slope_DEF.ProbabilityResults_PEM

        Public PEMTornadoPercentil As Slope_DEF.PEM_TORNADO_PERCENTIL = Nothing

        'RFEM/Monte Carlo Key Bank
        Public lstRandomKeys As List(Of Slope_DEF.Prob_Key) = New List(Of Slope_DEF.Prob_Key)
        Public lstRandomValues As List(Of List(Of Double)) = New List(Of List(Of Double))
        Public lstIndexValues_Latin As List(Of List(Of Integer)) = New List(Of List(Of Integer))

        Public SlipOutlinesAreOffsets As Boolean = False

        Public ModelVolumes As List(Of Integer)

        ''' <summary>
        ''' Sets display defaults and one result slot per method: intTotalMethodNumber inner lists,
        ''' each holding one new MF_FoS. intTotalMethodNumber is expected not to exceed
        ''' Constant.TotalMethodNumber, since every access through FOSAnalysisMethod trims the list
        ''' to that size.
        ''' </summary>
        Public Sub New(intTotalMethodNumber As Integer, systemType As GeneralDEF.SYSTEM_TYPE)
            MyBase.New()
            CriticalSlipSurfaceLineStroke = New CADDEF.LINE_STROKE()
            CriticalSlipSurfaceLineStroke.LineColor = Color.Red
            CriticalSlipSurfaceLineStroke.LineWeight = 3
            CriticalSlipSurfaceLineStroke.LineStyle = CADDEF.SYMENIA_LINE_STYLE.DOTTED
            LiquefactionLineStroke = New CADDEF.LINE_STROKE()
            LiquefactionLineStroke.LineColor = Color.Yellow
            LiquefactionLineStroke.LineWeight = 8
            LiquefactionLineStroke.LineStyle = CADDEF.SYMENIA_LINE_STYLE.SOLID
            ' Both constructors bind the FoS contour to the same template key; ActiveColumnContour
            ' gets its own key in SYMENIAValidate.
            FoSContourSetting.ContourTemplateKey = 396
            FOSAnalysisMethod = New List(Of List(Of Slope_DEF.MF_FoS))
            Dim intIndex As Integer
            For intIndex = 0 To intTotalMethodNumber - 1
                FOSAnalysisMethod.Add(New List(Of Slope_DEF.MF_FoS))
                FOSAnalysisMethod(intIndex).Add(New Slope_DEF.MF_FoS)
                FOSAnalysisMethod(intIndex)(0) = FOSAnalysisMethod(intIndex)(0)
            Next
        End Sub

        ''' <summary>
        ''' Parameterless constructor, which XmlSerializer requires. It sets the same display
        ''' defaults but leaves FOSAnalysisMethod empty.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            CriticalSlipSurfaceLineStroke = New CADDEF.LINE_STROKE()
            CriticalSlipSurfaceLineStroke.LineColor = Color.Red
            CriticalSlipSurfaceLineStroke.LineWeight = 3
            CriticalSlipSurfaceLineStroke.LineStyle = CADDEF.SYMENIA_LINE_STYLE.DOTTED
            LiquefactionLineStroke = New CADDEF.LINE_STROKE()
            LiquefactionLineStroke.LineColor = Color.Yellow
            LiquefactionLineStroke.LineWeight = 8
            LiquefactionLineStroke.LineStyle = CADDEF.SYMENIA_LINE_STYLE.SOLID
            FoSContourSetting.ContourTemplateKey = 396
            FOSAnalysisMethod = New List(Of List(Of Slope_DEF.MF_FoS))
        End Sub

        ''' <summary>
        ''' Empties the computed slip, critical-mass, grid, method and water-table lists, skipping
        ''' any that are Nothing. Settings, supports, probability and sensitivity lists,
        ''' FOSAnalysisMethod and Rotation3DFOS_List are not touched.
        ''' </summary>
        Public Sub Clear()
            If CriticalMassList IsNot Nothing Then
                CriticalMassList.Clear()
            End If
            If CriticalSlipSurfaceList IsNot Nothing Then
                CriticalSlipSurfaceList.Clear()
            End If
            If AllSlipSurfaceList IsNot Nothing Then
                AllSlipSurfaceList.Clear()
            End If
            If CriticalMass3DList IsNot Nothing Then
                CriticalMass3DList.Clear()
            End If
            If AllSlipSurface3DList IsNot Nothing Then
                AllSlipSurface3DList.Clear()
            End If
            If FoSGrid3DList IsNot Nothing Then
                FoSGrid3DList.Clear()
            End If
            ' Clearing methodIndexList resets the stride used by every flat result index, so it
            ' must be refilled together with the result lists.
            If methodIndexList IsNot Nothing Then
                methodIndexList.Clear()
            End If
            If FoSGridList IsNot Nothing Then
                FoSGridList.Clear()
            End If
            If FoSMinSlipList IsNot Nothing Then
                FoSMinSlipList.Clear()
            End If
            If WaterTableLineList IsNot Nothing Then
                WaterTableLineList.Clear()
            End If
            If WaterTableLineList_Final IsNot Nothing Then
                WaterTableLineList_Final.Clear()
            End If
        End Sub

#Region "calculation iteration"

        ''' <summary>
        ''' Assigning a negative iteration stores 0 instead, so assigning -3 leaves 0. There is no
        ''' upper check, so lookups must guard the upper end themselves, as GetCurrentCriticalMass
        ''' does.
        ''' </summary>
        Public Property iterationIndex_To_Show() As Integer
            Get
                Return _iterationIndex_To_Show
            End Get
            Set(ByVal Value As Integer)
                _iterationIndex_To_Show = Value
                If Not IsiterationIndex_To_ShowValid() Then
                    _iterationIndex_To_Show = 0
                End If
            End Set
        End Property

        Function IsiterationIndex_To_ShowValid() As Boolean
            Return _iterationIndex_To_Show >= 0
        End Function

#End Region

#Region "Method Index"

        ' method index in the available lists

        Public ReadOnly Property MethodIndexInAvailableList() As Integer
            Get
                ' Position of methodIndex_To_Show in methodIndexList. A method that was not
                ' analysed maps to 0, the first method's results, rather than failing.
                For index As Integer = 0 To methodIndexList.Count - 1
                    If DirectCast(methodIndexList(index), Constant.METHOD_INDEX) = methodIndex_To_Show Then
                        MethodIndexInAvailableList = index
                        Exit Property
                    End If
                Next

                MethodIndexInAvailableList = 0
            End Get
        End Property

        ' min factor of safety ... slope BE list's current index, used to initialize/retrieve the BE object from slope BE list

        Public ReadOnly Property SlopeBEListsCurrentIndex() As Integer
            Get
                ' Flat index into per-method, per-iteration result lists. With methodIndexList
                ' holding Bishop, Spencer and GLE, GLE displayed and iteration 1, this is 2 + 3 ×
                ' 1 = 5.
                SlopeBEListsCurrentIndex = MethodIndexInAvailableList + methodIndexList.Count * iterationIndex_To_Show
            End Get
        End Property

        ''' <summary>
        ''' Default indexer, so an instance can be indexed directly by a METHOD_INDEX; an unlisted
        ''' method gives 0, as in MethodIndexInAvailableList.
        ''' </summary>
        Default Public ReadOnly Property MethodIndexSpecificInAvailableList(ByVal md As Constant.METHOD_INDEX) As Integer
            Get
                For index As Integer = 0 To methodIndexList.Count - 1
                    If DirectCast(methodIndexList(index), Constant.METHOD_INDEX) = md Then
                        MethodIndexSpecificInAvailableList = index
                        Exit Property
                    End If
                Next

                MethodIndexSpecificInAvailableList = 0
            End Get
        End Property

        Public ReadOnly Property SlopeBEListsSpecificMethodCurrentIndex(ByVal md As Constant.METHOD_INDEX) As Integer
            Get
                ' Same flat index for a chosen method instead of the displayed one, still at the
                ' displayed iteration.
                SlopeBEListsSpecificMethodCurrentIndex = MethodIndexSpecificInAvailableList(md) + methodIndexList.Count * iterationIndex_To_Show
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Saves Grid_pvertex as a flat array, row by row, with the X and Y of the last element
        ''' holding the grid's upper bounds. For upper bounds 2 and 3, point (1, 2) is stored at 1 ×
        ''' 4 + 2 = 6. Nothing is written when there is no grid.
        ''' </summary>
        <XmlArray("Grid_points"), XmlArrayItem("P")>
        Public Property XMLGrid_pvertex() As SIMPLE_2D_POINT_D()
            Get
                If Not Grid_pvertex Is Nothing Then
                    Dim results((UBound(Grid_pvertex, 1) + 1) * (UBound(Grid_pvertex, 2) + 1) + 1) As SIMPLE_2D_POINT_D
                    For i As Integer = 0 To UBound(Grid_pvertex, 1)
                        For k As Integer = 0 To UBound(Grid_pvertex, 2)
                            results(i * (UBound(Grid_pvertex, 2) + 1) + k) = Grid_pvertex(i, k)
                        Next
                    Next
                    results(UBound(results)).X = UBound(Grid_pvertex, 1)
                    results(UBound(results)).Y = UBound(Grid_pvertex, 2)
                    Return results
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As SIMPLE_2D_POINT_D())
                ' The bounds are read back from the last element and converted with CInt before
                ' the grid is reallocated, so the setter expects the array shape the getter
                ' produces.
                Dim iGrid_nx As Integer = CInt(value(UBound(value)).X)
                Dim iGrid_ny As Integer = CInt(value(UBound(value)).Y)
                ReDim Grid_pvertex(iGrid_nx, iGrid_ny)
                For i As Integer = 0 To iGrid_nx
                    For k As Integer = 0 To iGrid_ny
                        Grid_pvertex(i, k) = value(i * (iGrid_ny + 1) + k)
                    Next
                Next
            End Set
        End Property

        ''' <summary>
        ''' Walks an entity collection, including nested grouping collections, and gives any entity
        ''' with a key above 99999 a new unique key when the data source rejects its current one.
        ''' Keys at or below that limit are kept.
        ''' </summary>
        Private Sub InsertIndexIDFromCollection(ds As SYMENIADataSource, collection As EntityCollection)
            If collection IsNot Nothing Then
                For i As Integer = 0 To collection.Count - 1
                    If collection(i).Key > 99999 Then 'General Convention for default model.
                        ' The data source decides whether the key is accepted; a rejected key is
                        ' replaced, and the entity stays in the collection.
                        If Not ds.SYMENIAValidate_InsertIndexID(collection(i).Key) Then
                            Dim uniqueIndex As Integer = ds.GetUniqueIndexID()
                            collection(i).Key = uniqueIndex
                        End If
                    End If
                    ' Grouping entities are searched after their own key is checked, so nested
                    ' keys are validated too.
                    If TypeOf collection(i) Is GroupingEntity Then
                        InsertIndexIDFromCollection(ds, CType(collection(i), GroupingEntity).Collection)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Aligns loaded back-end data with the model in a fixed order: entity keys first; then 3D
        ''' defaults, rotation origins and supports; then the active-column contour template; and
        ''' last, copies of the four slice templates. Each step fills or replaces only values that
        ''' are missing or, for templates, not custom.
        ''' </summary>
        Public Sub SYMENIAValidate(objSYMENIAModel As SYMENIA.Model.LanroRenModel) 'Add Tabbed Slope BE Changes

            ' U-Stream Back-Propagating fix
            If objSYMENIAModel.svFEModelDataSource IsNot Nothing Then
                InsertIndexIDFromCollection(objSYMENIAModel.svFEModelDataSource, UserEntities)
            End If

#Region "3D Rigid slope"

            If objSYMENIAModel.GetSystemType(GlobalSettings.SYMENIA_SOFTWARE.EVNERA) = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then

                'Backward compatibility for older files
                If SlidingMassExplostionSetting Is Nothing Then
                    SlidingMassExplostionSetting = New Slope_DEF.Sliding_Mass_Explosion
                End If

                If objSYMENIAModel.svFEModelDataSource IsNot Nothing AndAlso
                   objSYMENIAModel.svFEModelDataSource.GlobalModelSettings IsNot Nothing AndAlso
                   objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings IsNot Nothing Then

                    ' When rotation is enabled, critical masses with no rotation origin take the
                    ' model's default origin.
                    If CriticalMass3DList IsNot Nothing AndAlso objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationEnabled Then

                        'This script run after user select 3D model
                        'If there is a slope model in 3D mode, make sure all of the rotation point is assigned as
                        'model default
                        For Each cm As SlidingMass3D In CriticalMass3DList
                            If cm.RotationOrigin Is Nothing Then
                                cm.RotationOrigin =
                                    objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationOrigin
                            End If
                        Next

                    End If

                    'Sync Critical Mass 3D and Critical Slip surface rotation, if they have
                    ' different rotation point, show critical slip surface won't work
                    Dim rotation_point As Vector2d
                    ' Every 3D slip gets the rotation origin of the currently displayed critical
                    ' mass. If that mass has no origin but a real rotation angle, the model
                    ' default is used; with no origin and a NaN angle, rotation_point stays
                    ' Nothing and every slip's origin becomes Nothing.
                    If AllSlipSurface3DList IsNot Nothing AndAlso CriticalMass3DList IsNot Nothing AndAlso
                        CriticalMass3DList.Count > SlopeBEListsCurrentIndex Then

                        rotation_point = CriticalMass3DList.
                            Item(SlopeBEListsCurrentIndex).RotationOrigin

                        If rotation_point Is Nothing AndAlso
                           Not Double.IsNaN(CriticalMass3DList.
                                            Item(SlopeBEListsCurrentIndex).RotationAngle) Then

                            rotation_point =
                                objSYMENIAModel.svFEModelDataSource.GlobalModelSettings.SlopeAnalysisSettings.RotationOrigin
                        End If

                        For Each s3d As Slope_DEF.OneSlipSurface_3D In AllSlipSurface3DList
                            s3d.RotationOrigin = rotation_point
                        Next

                    End If

                    ' Supports and their properties are deep-copied from the front-end 3D model
                    ' only when this object holds none, so supports already saved here are kept.
                    If objSYMENIAModel.svFEModelDataSource.slpSlope3D.SupportList IsNot Nothing Then
                        If objSYMENIAModel.svFEModelDataSource.slpSlope3D.SupportList.Count > 0 Then
                            If SupportList3D Is Nothing OrElse SupportList3D.Count = 0 Then
                                SupportList3D =
                                    objSYMENIAModel.svFEModelDataSource.slpSlope3D.SupportList.DeepClone(True)
                                SupportPropertyList3D =
                                    objSYMENIAModel.svFEModelDataSource.slpSlope3D.SupportPropertyList.DeepClone(True)
                            End If
                        End If
                    End If
                End If
            End If

#End Region

            ' The active-column contour is always rebound to its fixed template key before
            ' syncing, whatever key was saved.
            If Me.ActiveColumnContour IsNot Nothing AndAlso objSYMENIAModel.viewTemplate IsNot Nothing Then
                Me.ActiveColumnContour.ContourTemplateKey = 395
                Dim contourTemplate As ContourTemplate = objSYMENIAModel.viewTemplate.AllContourTemplates.ItemByKey(Me.ActiveColumnContour.ContourTemplateKey)
                Me.ActiveColumnContour.SynchronizeFromTemplate(contourTemplate)
            End If

#Region "Issues#664 User-Defined-Templates for Slope Sliced WindowCanvasView."

            'Ensures if keys exist, that the keys are maintained from previous models.

            If objSYMENIAModel.viewTemplate IsNot Nothing Then
                ' A key that IsTemplateKeyCustom does not accept is replaced: a new template is
                ' built from the current one under a fresh unique key, with that key appended to
                ' its name, and added to the view template. The font, highlight and slice line
                ' keys below follow the same pattern.
                If Not TemplateBase.IsTemplateKeyCustom(Me._sliceArrowLineKey) Then

                    Dim intIndex = objSYMENIAModel.svFEModelDataSource.GetUniqueIndexID()

                    Dim currentViewTemplate As LineViewTemplate = objSYMENIAModel.viewTemplate.AllLineViewTemplates.ItemByKey(Me._sliceArrowLineKey)

                    Dim nlvw As New LineViewTemplate(intIndex,
                                                     currentViewTemplate.Name + intIndex.ToString(),
                                                     currentViewTemplate)
                    objSYMENIAModel.viewTemplate.AllLineViewTemplates.Add(nlvw)

                    Me._sliceArrowLineKey = intIndex

                End If

                If Not TemplateBase.IsTemplateKeyCustom(Me._sliceFontKey) Then

                    Dim intIndex = objSYMENIAModel.svFEModelDataSource.GetUniqueIndexID()

                    Dim currentViewTemplate As FontViewTemplate = objSYMENIAModel.viewTemplate.AllFontViewTemplates.ItemByKey(Me._sliceFontKey)

                    Dim nlvw As New FontViewTemplate(intIndex,
                                                     currentViewTemplate.Name + intIndex.ToString(),
                                                     currentViewTemplate)
                    objSYMENIAModel.viewTemplate.AllFontViewTemplates.Add(nlvw)

                    Me._sliceFontKey = intIndex

                End If


                If Not TemplateBase.IsTemplateKeyCustom(Me._sliceHighlightLineKey) Then

                    Dim intIndex = objSYMENIAModel.svFEModelDataSource.GetUniqueIndexID()

                    Dim currentViewTemplate As LineViewTemplate = objSYMENIAModel.viewTemplate.AllLineViewTemplates.ItemByKey(Me._sliceHighlightLineKey)

                    Dim nlvw As New LineViewTemplate(intIndex,
                                                     currentViewTemplate.Name + intIndex.ToString(),
                                                     currentViewTemplate)
                    objSYMENIAModel.viewTemplate.AllLineViewTemplates.Add(nlvw)

                    Me._sliceHighlightLineKey = intIndex

                End If


                'Allows only modification when defective.
                If Not TemplateBase.IsTemplateKeyCustom(Me._sliceLineKey) Then

                    Dim intIndex = objSYMENIAModel.svFEModelDataSource.GetUniqueIndexID()

                    Dim currentViewTemplate As LineViewTemplate =
                        objSYMENIAModel.viewTemplate.AllLineViewTemplates.ItemByKey(Me._sliceLineKey)

                    Dim nlvw As New LineViewTemplate(intIndex,
                                                     currentViewTemplate.Name + intIndex.ToString(),
                                                     currentViewTemplate)
                    objSYMENIAModel.viewTemplate.AllLineViewTemplates.Add(nlvw)

                    Me._sliceLineKey = intIndex

                End If
            End If

#End Region

        End Sub

#Region "Support for FoS Bands"

        ''' <summary>
        ''' True when the template is one of the four slice templates this object refers to, matched
        ''' on both key and template type, so a line template that shares the font key does not
        ''' count.
        ''' </summary>
        Public Function IsSpecialBackEndTemplate(tb As TemplateBase) As Boolean
            If Me._sliceArrowLineKey = tb.Key AndAlso TypeOf tb Is LineViewTemplate Then
                Return True
            ElseIf Me._sliceFontKey = tb.Key AndAlso TypeOf tb Is FontViewTemplate Then
                Return True
            ElseIf Me._sliceHighlightLineKey = tb.Key AndAlso TypeOf tb Is LineViewTemplate Then
                Return True
            ElseIf Me._sliceLineKey = tb.Key AndAlso TypeOf tb Is LineViewTemplate Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Writes a slip's outline into lineSegmentPoints as consecutive point pairs, one pair per
        ''' segment: the left edge from leftUp to leftLow, the base, then the right edge from
        ''' rightLow to rightUp. The slip's shape flags choose the base: straight polyline, circular
        ''' arc, arc with a composite part, or polyline with a composite part spliced in. The first
        ''' three shapes also append the centre point as a last, unpaired point.
        ''' </summary>
        Public Shared Sub GetSlipSurfaceLineSegments(slip As Slope_DEF.OneSlipSurface, ByRef lineSegmentPoints As Polygon3d)
            Dim i As Integer

            If slip.blnCircle = False AndAlso slip.blnComposite = False Then
                'hard code line
                lineSegmentPoints.Add(New Vector3d(slip.leftUp.X, slip.leftUp.Y, 0))
                lineSegmentPoints.Add(New Vector3d(slip.leftLow.X, slip.leftLow.Y, 0))

                lineSegmentPoints.Add(New Vector3d(slip.leftLow.X, slip.leftLow.Y, 0))

                ' Only vertices strictly between leftLow and rightLow in X are used. Each is added
                ' twice so it ends one segment and starts the next: base points leftLow, P1, P2,
                ' rightLow give leftLow to P1, P1 to P2 and P2 to rightLow.
                For i = 0 To slip.nVertex - 1
                    If slip.pVertexSlipSurfacePoints(i).X > slip.leftLow.X AndAlso slip.pVertexSlipSurfacePoints(i).X < slip.rightLow.X Then
                        lineSegmentPoints.Add(New Vector3d(slip.pVertexSlipSurfacePoints(i).X, slip.pVertexSlipSurfacePoints(i).Y, 0))
                        lineSegmentPoints.Add(New Vector3d(slip.pVertexSlipSurfacePoints(i).X, slip.pVertexSlipSurfacePoints(i).Y, 0))
                    End If
                Next

                lineSegmentPoints.Add(New Vector3d(slip.rightLow.X, slip.rightLow.Y, 0))

                lineSegmentPoints.Add(New Vector3d(slip.rightLow.X, slip.rightLow.Y, 0))
                lineSegmentPoints.Add(New Vector3d(slip.rightUp.X, slip.rightUp.Y, 0))

                lineSegmentPoints.Add(New Vector3d(slip.centerPoint.X, slip.centerPoint.Y, 0))
            ElseIf slip.blnCircle = True AndAlso slip.blnComposite = False Then
                'circle line
                lineSegmentPoints.Add(New Vector3d(slip.leftUp.X, slip.leftUp.Y, 0))
                lineSegmentPoints.Add(New Vector3d(slip.leftLow.X, slip.leftLow.Y, 0))

                lineSegmentPoints.Add(New Vector3d(slip.leftLow.X, slip.leftLow.Y, 0))

                ' The shared geometry helper supplies the arc from leftLow to rightLow, around the
                ' slip centre and with the slip radius.
                SYMENIAUtilities.Geometry.MakeSlipSurfaceArcPoints(lineSegmentPoints, slip.centerPoint, slip.SlipRadius, slip.leftLow, slip.rightLow)

                lineSegmentPoints.Add(New Vector3d(slip.rightLow.X, slip.rightLow.Y, 0))

                lineSegmentPoints.Add(New Vector3d(slip.rightLow.X, slip.rightLow.Y, 0))
                lineSegmentPoints.Add(New Vector3d(slip.rightUp.X, slip.rightUp.Y, 0))

                lineSegmentPoints.Add(New Vector3d(slip.centerPoint.X, slip.centerPoint.Y, 0))
            ElseIf slip.blnCircle = True AndAlso slip.blnComposite = True Then
                lineSegmentPoints.Add(New Vector3d(slip.leftUp.X, slip.leftUp.Y, 0))
                lineSegmentPoints.Add(New Vector3d(slip.leftLow.X, slip.leftLow.Y, 0))

                lineSegmentPoints.Add(New Vector3d(slip.leftLow.X, slip.leftLow.Y, 0))

                ' With a composite part, an arc runs from leftLow to the first composite point,
                ' straight segments join the composite points, and a second arc runs from the last
                ' composite point to rightLow.
                SYMENIAUtilities.Geometry.MakeSlipSurfaceArcPoints(lineSegmentPoints, slip.centerPoint, slip.SlipRadius, slip.leftLow, slip.pVertexCompPoints(0))

                lineSegmentPoints.Add(New Vector3d(slip.pVertexCompPoints(0).X, slip.pVertexCompPoints(0).Y, 0))

                'line
                For i = 0 To slip.nVertexComp - 2
                    lineSegmentPoints.Add(New Vector3d(slip.pVertexCompPoints(i).X, slip.pVertexCompPoints(i).Y, 0))
                    lineSegmentPoints.Add(New Vector3d(slip.pVertexCompPoints(i + 1).X, slip.pVertexCompPoints(i + 1).Y, 0))
                Next
                lineSegmentPoints.Add(New Vector3d(slip.pVertexCompPoints(slip.nVertexComp - 1).X, slip.pVertexCompPoints(slip.nVertexComp - 1).Y, 0))

                SYMENIAUtilities.Geometry.MakeSlipSurfaceArcPoints(lineSegmentPoints, slip.centerPoint, slip.SlipRadius, slip.pVertexCompPoints(slip.nVertexComp - 1), slip.rightLow)

                lineSegmentPoints.Add(New Vector3d(slip.rightLow.X, slip.rightLow.Y, 0))

                lineSegmentPoints.Add(New Vector3d(slip.rightLow.X, slip.rightLow.Y, 0))
                lineSegmentPoints.Add(New Vector3d(slip.rightUp.X, slip.rightUp.Y, 0))

                lineSegmentPoints.Add(New Vector3d(slip.centerPoint.X, slip.centerPoint.Y, 0))
            ElseIf slip.blnCircle = False AndAlso slip.blnComposite = True Then
                Dim tempPoints As New Polygon3d
                Dim compLineBetter As Boolean = False

                tempPoints.Add(New Vector3d(slip.leftUp.X, slip.leftUp.Y, 0))
                tempPoints.Add(New Vector3d(slip.leftLow.X, slip.leftLow.Y, 0))

                ' Vertices left of the first composite point are kept. At the first vertex at or
                ' beyond it, all composite points are inserted once; after that only vertices
                ' right of the last composite point are kept, so the composite part replaces the
                ' base in between.
                For i = 0 To slip.nVertex - 1
                    If slip.pVertexSlipSurfacePoints(i).X > slip.leftLow.X AndAlso slip.pVertexSlipSurfacePoints(i).X < slip.rightLow.X Then
                        If compLineBetter = False Then
                            If slip.pVertexSlipSurfacePoints(i).X < slip.pVertexCompPoints(0).X Then
                                tempPoints.Add(New Vector3d(slip.pVertexSlipSurfacePoints(i).X, slip.pVertexSlipSurfacePoints(i).Y, 0))
                            Else
                                For ic As Integer = 0 To slip.nVertexComp - 1
                                    tempPoints.Add(New Vector3d(slip.pVertexCompPoints(ic).X, slip.pVertexCompPoints(ic).Y, 0))
                                Next

                                compLineBetter = True
                            End If
                        Else
                            If slip.pVertexSlipSurfacePoints(i).X > slip.pVertexCompPoints(slip.nVertexComp - 1).X Then
                                tempPoints.Add(New Vector3d(slip.pVertexSlipSurfacePoints(i).X, slip.pVertexSlipSurfacePoints(i).Y, 0))
                            End If
                        End If
                    End If
                Next
                tempPoints.Add(New Vector3d(slip.rightLow.X, slip.rightLow.Y, 0))
                tempPoints.Add(New Vector3d(slip.rightUp.X, slip.rightUp.Y, 0))

                ' only convert to line segments when the arc is decomposed into more than one line.
                If tempPoints.Count >= 2 Then
                    ' The polyline becomes pairs, with the first and last points written once and
                    ' every interior point twice: A, B, C, D becomes A, B, B, C, C, D, which are
                    ' the segments AB, BC and CD.
                    lineSegmentPoints.Add(tempPoints(0))
                    For i = 1 To tempPoints.Count - 2
                        lineSegmentPoints.Add(tempPoints(i))
                        lineSegmentPoints.Add(tempPoints(i))
                    Next
                    lineSegmentPoints.Add(tempPoints(tempPoints.Count - 1))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Fetches the minimum-FoS result for one 2D centre-grid cell, using the moment-based or
        ''' force-based lookup chosen by the method, then optionally filters it. A method without a
        ''' case, such as SAFE, leaves aFoS_Rmin as passed in. Without filtering it always returns
        ''' True.
        ''' </summary>
        Public Function Get_CenterGridMinFoS(ByVal aFoSGrid As SVSFEModels.EvneRa.Common.Slope_DEF.FoS_Grid, ByVal methodIndex As Constant.METHOD_INDEX, ByVal blnDisp As Boolean, ByVal ix As Integer, ByVal iy As Integer, ByRef aFoS_Rmin As Slope_DEF.FoS_Rmin, ByVal blnNeedFilter As Boolean) As Boolean
            Select Case methodIndex
                Case Constant.METHOD_INDEX.Bishop
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Moment(ix, iy, blnDisp)
                Case Constant.METHOD_INDEX.CorpsEngOne
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Force(ix, iy, blnDisp)
                Case Constant.METHOD_INDEX.CorpsEngTwo
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Force(ix, iy, blnDisp)
                Case Constant.METHOD_INDEX.GLE
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Moment(ix, iy, blnDisp)
                Case Constant.METHOD_INDEX.Janbu
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Force(ix, iy, blnDisp)
                Case Constant.METHOD_INDEX.JanbuGen
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Force(ix, iy, blnDisp)
                Case Constant.METHOD_INDEX.Kulhawy
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Force(ix, iy, blnDisp)
                Case Constant.METHOD_INDEX.LK
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Force(ix, iy, blnDisp)
                Case Constant.METHOD_INDEX.MP
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Moment(ix, iy, blnDisp)
                Case Constant.METHOD_INDEX.Ordinay
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Moment(ix, iy, blnDisp)
                Case Constant.METHOD_INDEX.Sarma
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Moment(ix, iy, blnDisp)
                Case Constant.METHOD_INDEX.Spencer
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Moment(ix, iy, blnDisp)
                Case Constant.METHOD_INDEX.Sarma_NV
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Force(ix, iy, blnDisp)
            End Select
            If blnNeedFilter = False Then
                Return True
            Else
                ' Filter bounds are exclusive, as in Slip3DPassesFilter, but NUMBERS tests the
                ' result's SlipSurfaceIndex. NON_CONVERGE and options without a case, including
                ' ALL_INCLUDING_NON_CONVERGED, return False.
                Select Case Me.ShowSlipSurfaceSettings.filterOption
                    Case FILTER_SURFACE_OPTIONS.ALL
                        Return True
                    Case FILTER_SURFACE_OPTIONS.LESS_THAN
                        If aFoS_Rmin.bjs < Me.ShowSlipSurfaceSettings.lessThan Then Return True
                    Case FILTER_SURFACE_OPTIONS.FROM_TO
                        If aFoS_Rmin.bjs > Me.ShowSlipSurfaceSettings.sngFrom AndAlso aFoS_Rmin.bjs < Me.ShowSlipSurfaceSettings.sngTo Then Return True
                    Case FILTER_SURFACE_OPTIONS.NUMBERS
                        If Me.ShowSlipSurfaceSettings.lstSlipSurfaceIndex.Contains(aFoS_Rmin.SlipSurfaceIndex) Then Return True
                    Case FILTER_SURFACE_OPTIONS.NON_CONVERGE
                        Return False
                End Select
                Return False
            End If
        End Function

        ''' <summary>
        ''' 3D counterpart over a three-index grid. SAFE is accepted but fetches nothing. Any other
        ''' method without a case, such as Sarma_NV, shows an error message box and continues with
        ''' aFoS_Rmin unchanged.
        ''' </summary>
        Public Function Get_CenterGridMinFoS_3D(ByVal aFoSGrid As SVSFEModels.EvneRa.Common.Slope_DEF.FoS_Grid_3D, ByVal methodIndex As Constant.METHOD_INDEX, ByVal blnDisp As Boolean, ByVal ix As Integer, ByVal iy As Integer, ByVal iz As Integer, ByRef aFoS_Rmin As Slope_DEF.FoS_Rmin, ByVal blnNeedFilter As Boolean) As Boolean

            Select Case methodIndex
                Case Constant.METHOD_INDEX.Bishop
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Moment_3D(ix, iy, iz, blnDisp)
                Case Constant.METHOD_INDEX.CorpsEngOne
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Force_3D(ix, iy, iz, blnDisp)
                Case Constant.METHOD_INDEX.CorpsEngTwo
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Force_3D(ix, iy, iz, blnDisp)
                Case Constant.METHOD_INDEX.GLE
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Moment_3D(ix, iy, iz, blnDisp)
                Case Constant.METHOD_INDEX.Janbu
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Force_3D(ix, iy, iz, blnDisp)
                Case Constant.METHOD_INDEX.JanbuGen
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Force_3D(ix, iy, iz, blnDisp)
                Case Constant.METHOD_INDEX.Kulhawy
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Force_3D(ix, iy, iz, blnDisp)
                Case Constant.METHOD_INDEX.LK
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Force_3D(ix, iy, iz, blnDisp)
                Case Constant.METHOD_INDEX.MP
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Moment_3D(ix, iy, iz, blnDisp)
                Case Constant.METHOD_INDEX.Ordinay
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Moment_3D(ix, iy, iz, blnDisp)
                Case Constant.METHOD_INDEX.Sarma
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Moment_3D(ix, iy, iz, blnDisp)
                Case Constant.METHOD_INDEX.Spencer
                    aFoS_Rmin = aFoSGrid.Get_CenterGridMinFoS_Moment_3D(ix, iy, iz, blnDisp)
                Case Constant.METHOD_INDEX.SAFE
                Case Else
                    MessageBox.Show(GlobalSettings.Language.Translate("ThisMethodHasNotBeenDefinedYet"), "Get_CenterGridMinFoS", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Select
            If blnNeedFilter = False Then
                Return True
            Else
                ' Same filter rules as the 2D lookup.
                Select Case Me.ShowSlipSurfaceSettings.filterOption
                    Case FILTER_SURFACE_OPTIONS.ALL
                        Return True
                    Case FILTER_SURFACE_OPTIONS.LESS_THAN
                        If aFoS_Rmin.bjs < Me.ShowSlipSurfaceSettings.lessThan Then Return True
                    Case FILTER_SURFACE_OPTIONS.FROM_TO
                        If aFoS_Rmin.bjs > Me.ShowSlipSurfaceSettings.sngFrom AndAlso aFoS_Rmin.bjs < Me.ShowSlipSurfaceSettings.sngTo Then Return True
                    Case FILTER_SURFACE_OPTIONS.NUMBERS
                        If Me.ShowSlipSurfaceSettings.lstSlipSurfaceIndex.Contains(aFoS_Rmin.SlipSurfaceIndex) Then Return True
                    Case FILTER_SURFACE_OPTIONS.NON_CONVERGE
                        Return False
                End Select
                Return False
            End If
        End Function

        ''' <summary>
        ''' Set once Dispose(Boolean) has run, so a second call does nothing.
        ''' </summary>
        Private disposedValue As Boolean

#End Region

#Region "Support for FoS Bands"
        ''' <summary>
        ''' Disposes only the top-level FilledEntity items of UserEntities; entities of other types,
        ''' and children inside grouping entities, are not visited here. Each entity is disposed
        ''' inside a write lock taken on it.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing AndAlso _userEntities IsNot Nothing Then
                    For Each fe As FilledEntity In _userEntities.OfType(Of FilledEntity)()
                        Using writeLock = New SVSFEModels.EntityWriteLockBase(fe)
                            If fe Is Nothing Then Continue For
                            fe.Dispose()
                        End Using
                    Next
                End If
            End If

            ' Marked disposed even when called with disposing False, which skips disposing the
            ' entities.
            Me.disposedValue = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
        End Sub

#End Region
    End Class
End Namespace
