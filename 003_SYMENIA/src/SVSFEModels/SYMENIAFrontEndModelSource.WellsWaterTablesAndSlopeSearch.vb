' Answers questions about a model's wells, tunnels, rivers, water tables, piezometric lines and
' slope-search settings, and refreshes geometry that depends on the ground surfaces.
' Position-based getters index straight into the info lists, while the ID lookups scan them and
' return Nothing on a miss; DeleteTunnelPlots and DeleteWellPlots use that Nothing to drop plot
' settings whose data set is gone. The Has_* checks read the chosen initial condition through
' InitialCondition, then pick the 2D or 3D list, slope object or DAT structure by SystemType, and
' several of them also branch on GlobalSettings.SoftwareID. The Validate* routines recompute
' entry, exit and search-point elevations from the current top surfaces, so they give stale
' results if the surfaces change after they run.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.SVSFEModels.BH
Imports SYMENIA.SVSFEModels.BH.Common
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SVSFEModels.EvneRa.Common.Constant
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF
Namespace SVSFEModels
Partial Public Class SYMENIAFrontEndModelSource
    Inherits SYMENIADataSource

#Region "Well pump model structure"
    ''' <summary>
    ''' get the number of wells on the wellpump info list
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property WellCount As Integer
        Get
            ' A missing list counts as zero wells, so a loop from 0 to WellCount - 1 runs no times
            ' instead of touching a Nothing list.
            If WellPumpInfoList IsNot Nothing Then
                Return WellPumpInfoList.Count
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Get Well pump which has index
    ''' </summary>
    ''' <param name="index">index of Wellpump</param>
    ''' <returns>OneWellPump object</returns>
    Public Function GetOneWell(index As Integer) As OneWellPump
        ' The index is a zero-based list position, not a WellPumpID, and no range check is made
        ' here; callers keep it within 0 to WellCount - 1.
        Return WellPumpInfoList(index)
    End Function

    ''' <summary>
    ''' Get number of Tunnel 
    ''' </summary>
    <XmlIgnore()> Public ReadOnly Property TunnelCount As Integer
        Get
            ' Same rule as WellCount: no tunnel list means a count of zero.
            If TunnelInfoList IsNot Nothing Then
                Return TunnelInfoList.Count
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Get OneTunnel which has index
    ''' </summary>
    ''' <param name="index">index of Tunnel</param>
    ''' <returns>OneTunnel object</returns>
    Public Function GetOneTunnel(index As Integer) As OneTunnel
        ' Position-based access; use Get_OneTunnel to find a tunnel by its TunnelID instead.
        Return TunnelInfoList(index)
    End Function

    '-------------------------------------------------------------------------------------------
    '----------------------- RIVER SPECIFICATIONS-----------------------------------------------
    '-------------------------------------------------------------------------------------------
    <XmlIgnore()> Public ReadOnly Property RiverCount As Integer
        Get
            ' A missing river list reports zero rivers.
            If RiverInfoList IsNot Nothing Then
                Return RiverInfoList.Count
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Zero-based position in RiverInfoList, with no range check; keep index below RiverCount.
    ''' </summary>
    Public Function GetOneRiver(index As Integer) As OneRiver
        Return RiverInfoList(index)
    End Function
#End Region

    ''' <summary>
    ''' Linear search by TunnelID that returns the first match. Unlike TunnelCount, it reads
    ''' TunnelInfoList without a Nothing test, so the list must already exist.
    ''' </summary>
    Public ReadOnly Property Get_OneTunnel(intTunnelID As Integer) As OneTunnel
        Get
            Dim oTunnel As OneTunnel = Nothing
            For i As Integer = 0 To TunnelInfoList.Count - 1
                oTunnel = CType(TunnelInfoList(i), OneTunnel)
                If intTunnelID = oTunnel.TunnelID Then
                    Return oTunnel
                End If
            Next
            ' Nothing signals that no tunnel carries this ID; DeleteTunnelPlots relies on this to
            ' spot plots whose tunnel is gone.
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Linear search by WellPumpID returning the first match, or Nothing when none matches;
    ''' WellPumpInfoList must already exist.
    ''' </summary>
    Public ReadOnly Property Get_OneWell(intWellPumpID As Integer) As OneWellPump
        Get
            Dim oWell As OneWellPump = Nothing
            For i As Integer = 0 To WellPumpInfoList.Count - 1
                oWell = CType(WellPumpInfoList(i), OneWellPump)
                If intWellPumpID = oWell.WellPumpID Then
                    Return oWell
                End If
            Next
            Return Nothing
        End Get
    End Property


#Region "Tunnel Methods"

    ''' <summary>
    ''' Removes every tunnel plot whose DataSetIndex no longer matches any TunnelID. DataSetIndex is
    ''' read as a tunnel ID, not as a list position, so plots survive reordering of the tunnel list.
    ''' </summary>
    Public Sub DeleteTunnelPlots()
        Dim onePlot As GeneralDEF.PLOT_SETTINGS

        If (Me.OutputSettings Is Nothing) OrElse (Me.OutputSettings.PlotSettingList Is Nothing) Then Exit Sub

        ' Walks backwards so RemoveAt only shifts items already visited; with 5 plots, removing
        ' index 3 moves old index 4 to 3, which the loop has passed.
        For i As Int32 = Me.OutputSettings.PlotSettingList.Count - 1 To 0 Step -1
            onePlot = CType(Me.OutputSettings.PlotSettingList(i), GeneralDEF.PLOT_SETTINGS)

            If onePlot.PlotType = GeneralDEF.PLOT_TYPES.Tunnel Then
                ' Example: tunnels with IDs 1 and 3 and a tunnel plot with DataSetIndex 2 gives
                ' Nothing here, so that plot is removed.
                If IsNothing(Get_OneTunnel(onePlot.DataSetIndex)) Then
                    Me.OutputSettings.PlotSettingList.RemoveAt(i)
                End If
            End If
        Next
    End Sub


#End Region

#Region "Wellpump Methods"

    ''' <summary>
    ''' Same pruning as DeleteTunnelPlots but for plots of type Well, matched against WellPumpID
    ''' through Get_OneWell.
    ''' </summary>
    Public Sub DeleteWellPlots()
        Dim onePlot As GeneralDEF.PLOT_SETTINGS

        If (Me.OutputSettings Is Nothing) OrElse (Me.OutputSettings.PlotSettingList Is Nothing) Then Exit Sub

        ' Reverse order keeps indices of unvisited plots valid after RemoveAt.
        For i As Int32 = Me.OutputSettings.PlotSettingList.Count - 1 To 0 Step -1
            onePlot = CType(Me.OutputSettings.PlotSettingList(i), GeneralDEF.PLOT_SETTINGS)

            If onePlot.PlotType = GeneralDEF.PLOT_TYPES.Well Then
                If IsNothing(Get_OneWell(onePlot.DataSetIndex)) Then
                    Me.OutputSettings.PlotSettingList.RemoveAt(i)
                End If
            End If

        Next
    End Sub

#End Region

    ''' <summary>
    ''' Refreshes only net percolation flux sections, and only for a 2D model that has SVFlux and
    ''' something to draw; any other model returns with the sections untouched.
    ''' </summary>
    Public Sub UpdateNetPercolationCoordinate()
        If Me.SystemType <> GeneralDEF.SYSTEM_TYPE.TWO_DIMMENSION Then
            Return
        End If
        If Not HasSVFlux() Then
            Return
        End If
        If Not Me.HasSomethingToDraw Then
            Return
        End If
        If (Me.OutputSettings Is Nothing) OrElse (Me.OutputSettings.FluxSectionList Is Nothing) Then Exit Sub
        Dim oFluxSection As OneFluxSection = Nothing
        ' Each matching section recomputes its own coordinates from this model; other flux section
        ' types are left unchanged.
        For i As Int32 = 0 To Me.OutputSettings.FluxSectionList.Count - 1
            oFluxSection = CType(Me.OutputSettings.FluxSectionList(i), OneFluxSection)
            If oFluxSection.FluxType = OneFluxSection.FluxSectionType.NetPercolation Then
                oFluxSection.UpdateNetPercolationCoordinate(Me)
            End If
        Next
    End Sub


    ''' <summary>
    ''' For each well, recomputes coordinates with CalcCood and then depth with CalcDepth, both
    ''' against this model. WellPumpInfoList is read without a Nothing test.
    ''' </summary>
    Public Sub ReCalculateWells()
        Dim oWell As OneWellPump
        For iWell As Integer = 0 To WellPumpInfoList.Count - 1
            oWell = CType(WellPumpInfoList(iWell), OneWellPump)
            oWell.CalcCood(Me)
            oWell.CalcDepth(Me)
            If SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                ' In 3D the surface indices are pulled back into range after surfaces may have
                ' been removed. With 4 surfaces (last index 3), a SurfaceBegin of 6 becomes 3,
                ' while a surfaceend of 5 is reset to 0 rather than clamped.
                If oWell.SurfaceBegin > SurfaceInfoList.Count - 1 Then oWell.SurfaceBegin = SurfaceInfoList.Count - 1
                If oWell.surfaceend > SurfaceInfoList.Count - 1 Then oWell.surfaceend = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each tunnel recalculates its location from the current model; TunnelInfoList must exist.
    ''' </summary>
    Public Sub ReCalculateTunnels()
        Dim oTunnel As OneTunnel
        For iTunnel As Integer = 0 To TunnelInfoList.Count - 1
            oTunnel = CType(TunnelInfoList(iTunnel), OneTunnel)
            oTunnel.ReCalculateLocation(Me)
        Next
    End Sub

    ''' <summary>
    ''' True only when the list for the current dimension holds at least one water table and the
    ''' SVFlux head initial condition has been set to WATER_SURFACES; region assignments are not
    ''' examined.
    ''' </summary>
    Public Function Has_WaterTableLineSVFlux() As Boolean
        If Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            If Me.WaterTable3DInfoList Is Nothing OrElse Me.WaterTable3DInfoList.Count < 1 Then Return False
        Else
            If Me.WaterTable2DInfoList Is Nothing OrElse Me.WaterTable2DInfoList.Count < 1 Then Return False
        End If
        Return SYMENIAInitialConditions.Has_ICTypeBeenSelected(Me, SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.WATER_SURFACES)
    End Function
    ''' <summary>
    ''' Reads the 2D water table list by zero-based position and casts the entry to OneFeature.
    ''' </summary>
    Public Function GetOneWaterTableLine(ByVal index As Integer) As OneFeature
        Return CType(Me.WaterTable2DInfoList(index), OneFeature)
    End Function
    ''' <summary>
    ''' 3D counterpart: returns the water table surface at that zero-based position.
    ''' </summary>
    Public Function GetOneWaterTableSurface(ByVal index As Integer) As OneSurface
        Return Me.WaterTable3DInfoList(index)
    End Function

    ''' <summary>
    ''' set the slope 3D represent for 3D slope
    ''' </summary>
    Public Property slpSlope3D() As EvneRa.S3D.Model.Slope3D
        Get
            Return _slpSlope3D
        End Get
        Set(value As EvneRa.S3D.Model.Slope3D)
            _slpSlope3D = value
        End Set
    End Property

    ''' <summary>
    '''     Check if current model requires at least one WaterTable Line
    ''' </summary>
    Public Function Has_WaterTableLine() As Boolean
        ' True when the active initial condition uses water surfaces and, for the current
        ' dimension, a water table exists that a region actually refers to.
        Dim oIC As SYMENIAInitialConditions.INITIAL_CONDITIONS = Nothing

        ' ACUMESH_BACKEND appears in both branches. Because this one is tested first, a model that
        ' has EvneRa uses the EvneRa PWP condition and never reaches the SVFlux head condition.
        If ((GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA) OrElse (GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND)) AndAlso HasEvneRa() = True Then
            oIC = InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1)
        ElseIf ((GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX) OrElse (GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.ACUMESH_BACKEND)) AndAlso HasSVFlux() = True Then
            oIC = InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1)
        End If

        ' Nothing here means neither branch applied, for example when SoftwareID is neither
        ' EVNERA, SVFLUX nor ACUMESH_BACKEND, or when the model lacks the matching module.
        If oIC Is Nothing Then
            Return False
        ElseIf (oIC.ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.WATER_SURFACES) AndAlso (oIC.ICType <> SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.WATERSURFACES_DISCRETE_POINTS) Then
            Return False
        Else
            If Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                If (Me.WaterTable3DInfoList Is Nothing) OrElse (Me.WaterTable3DInfoList.Count < 1) Then Return False
                ' first, find a region that has been using water table line(suppose layer 1)
                Dim oRegion As OneRegion = Nothing
                ' Every region is checked layer by layer, from index SurfaceInfoList.Count - 2
                ' down to 0; with 5 surfaces that visits layers 3, 2, 1 and 0.
                For iRegion As Integer = 0 To RegionInfoList.Count - 1
                    oRegion = CType(RegionInfoList(iRegion), OneRegion)
                    For iLayer As Integer = SurfaceInfoList.Count - 2 To 0 Step -1
                        ' The Count test guards the index into RegionLayer_WaterPiezoType. Piezo
                        ' numbers are 1-based, so with 2 water tables only 1 or 2 count; 0 means
                        ' no water table assigned.
                        If oRegion.RegionLayer_WaterPiezoType IsNot Nothing AndAlso
                            oRegion.RegionLayer_WaterPiezoType.Count > iLayer AndAlso
                          oRegion.RegionLayer_WaterPiezoType(iLayer) = GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE AndAlso
                            oRegion.RegionLayer_WaterPiezoNumber(iLayer) > 0 AndAlso oRegion.RegionLayer_WaterPiezoNumber(iLayer) <= Me.WaterTable3DInfoList.Count Then
                            Return True
                        End If
                    Next
                Next
            Else
                ' In 2D at least one water table line must exist before any region is examined.
                If (Me.WaterTable2DInfoList Is Nothing) OrElse (Me.WaterTable2DInfoList.Count < 1) Then Return False
                'SVFLUX supports multiple phreatic lines but GUI only has 1
                If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVFLUX Then Return True
                ' now, check if any region is using water table line
                Dim oRegion As OneRegion = Nothing
                ' For other software, a region must point at a valid 1-based water table number;
                ' with 3 lines, a WaterPiezoNumber of 4 or 0 does not count.
                For iRegion As Integer = 0 To RegionInfoList.Count - 1
                    oRegion = CType(RegionInfoList(iRegion), OneRegion)
                    If (oRegion.WaterPiezoType = GeneralDEF.PIEZOLINE_TYPE.WATER_TABLE) AndAlso
                       (oRegion.WaterPiezoNumber > 0) AndAlso (oRegion.WaterPiezoNumber <= Me.WaterTable2DInfoList.Count) Then Return True
                Next
            End If

            ' Reached when no region in either dimension refers to an existing water table.
            Return False


        End If

    End Function
    ''' <summary>
    ''' For EvneRa, a piezometric line is needed only when the PWP initial condition uses
    ''' WATER_SURFACES or WATERSURFACES_DISCRETE_POINTS. In 3D, any piezometric surface is enough.
    ''' In 2D, a region must also reference a valid 1-based piezo line number.
    ''' </summary>
    Public Function Has_PiezometricLine() As Boolean
        If HasEvneRa() = False Then Return False
        If (SYMENIAInitialConditions.Has_ICTypeBeenSelected(Me, SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.WATER_SURFACES) = False) AndAlso
           (SYMENIAInitialConditions.Has_ICTypeBeenSelected(Me, SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.WATERSURFACES_DISCRETE_POINTS) = False) Then Return False
        If Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            If (Me.Piezometric3DInfoList Is Nothing) OrElse (Me.Piezometric3DInfoList.Count <= 0) Then Return False
            Return True
        Else
            If (Me.Piezoline2DInfoList Is Nothing) OrElse (Me.Piezoline2DInfoList.Count <= 0) Then Return False
            ' RegionInfoList is assumed present; only regions typed PIEZO_LINE are considered.
            For iRegion As Integer = 0 To RegionInfoList.Count - 1
                Dim oRegion = CType(RegionInfoList(iRegion), OneRegion)
                If (oRegion.WaterPiezoType = GeneralDEF.PIEZOLINE_TYPE.PIEZO_LINE) AndAlso
                      (oRegion.WaterPiezoNumber > 0) AndAlso (oRegion.WaterPiezoNumber <= Me.Piezoline2DInfoList.Count) Then Return True
            Next
        End If
        Return False
    End Function
    ''' <summary>
    ''' For SVSolid, only WATER_SURFACES on the SVFlux head condition qualifies, and any entry in
    ''' the piezometric list of the current dimension is enough, with no region check in either
    ''' dimension.
    ''' </summary>
    Public Function Has_SVSOLIDIC_PiezometricLine() As Boolean
        If HasSVSolid() = False Then Return False
        If SYMENIAInitialConditions.Has_ICTypeBeenSelected(Me, SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.WATER_SURFACES) = False Then Return False
        If Me.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            If (Me.Piezometric3DInfoList Is Nothing) OrElse (Me.Piezometric3DInfoList.Count <= 0) Then Return False
            Return True
        Else
            If (Me.Piezoline2DInfoList Is Nothing) OrElse (Me.Piezoline2DInfoList.Count <= 0) Then Return False
            Return True
        End If
    End Function

    ''' <summary>
    '''     Check if current model which requires at least one WaterTable Line
    '''     uses dat file, automesh, or reference link 
    ''' </summary>
    Public Function Has_WaterTable_Others() As Boolean
        ' Only the EvneRa PWP condition is examined. Without it, this returns False.
        Dim oIC As SYMENIAInitialConditions.INITIAL_CONDITIONS = InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1)
        ' No PWP initial condition means nothing to check.
        If oIC Is Nothing Then Return False

        ' check if we are using watertable line from dat file
        If (oIC.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DAT_FILE) OrElse
           (oIC.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE) OrElse
           (oIC.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.REFERENCE_LINK) Then
            ' For DAT-based types, the slope object of the current dimension supplies the PWP DAT
            ' structure; one selected state is enough to return True.
            Dim oDatFile As EvneRa.Common.Slope_DEF.DATFILESTRUCTURE
            If Me.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                oDatFile = Me.slpSlope2D.DATFileStructure_PWP
            Else
                oDatFile = Me.slpSlope3D.DATFileStructure_PWP
            End If

            If oDatFile IsNot Nothing AndAlso oDatFile.AllStatesList IsNot Nothing Then
                For i As Integer = 0 To oDatFile.AllStatesList.Count - 1
                    If oDatFile.AllStatesList(i).Selected = True Then Return True
                Next
            End If

            ' check if We have multiSetting watertableline
        ElseIf (oIC.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DISCRETE_POINTS) OrElse
            (oIC.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.WATERSURFACES_DISCRETE_POINTS) Then
            ' For discrete-point types, the point set must have at least 3 vertices, so 2 points
            ' give False.
            Dim oDiscreteWaterTable As EvneRa.Common.Slope_DEF.DiscretePoints = Nothing

            ' Discrete points are read only for EVNERA (from the slope model) and SVSOLID (from
            ' the initial condition). For any other software the result is False.
            If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
                If Me.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    oDiscreteWaterTable = Me.slpSlope2D.DiscretePoints
                Else
                    oDiscreteWaterTable = Me.slpSlope3D.DiscretePoints
                End If

            ElseIf GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
                oDiscreteWaterTable = oIC.DiscretePoints
            End If

            If oDiscreteWaterTable IsNot Nothing Then
                If oDiscreteWaterTable.nVertex >= 3 Then Return True
            End If
        End If


        Return False
    End Function

    ''' <summary>
    ''' Returns the PWP DAT structure in use, or Nothing when there is none.
    ''' </summary>
    Public Function Get_DATFileStructure_PWP() As EvneRa.Common.Slope_DEF.DATFILESTRUCTURE

        If GlobalSettings.SoftwareID = GlobalSettings.SYMENIA_SOFTWARE.SVSOLID Then
            ' SVSOLID skips the EvneRa checks and returns the water DAT structure of the SVFlux
            ' head initial condition.
            Return Me.InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.SVFlux_Head, -1, -1).DATFileStructure_WATER
        End If

        ' This check already requires EvneRa, a DAT-type PWP condition and at least one selected
        ' state, so a structure with nothing selected is never returned.
        If HasEVNERAPWPDATSpecification() = False Then Return Nothing

        ' The slope object matching SystemType supplies the structure; a missing slope object
        ' gives Nothing.
        If Me.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
            If Me.slpSlope2D Is Nothing Then Return Nothing
            Return Me.slpSlope2D.DATFileStructure_PWP
        End If
        If Me.slpSlope3D Is Nothing Then Return Nothing
        Return Me.slpSlope3D.DATFileStructure_PWP
    End Function
    ''' <summary>
    ''' True when a stress DAT (for Kulhawy or SAFE) or the PWP DAT has more than one selected
    ''' state. For example, 2 selected PWP states give True, while 1 gives False.
    ''' </summary>
    Public Function HasEVNERAMultipleIterations() As Boolean
        If HasEvneRa() = False Then Return False
        '1. check Stress.DAT file
        If (GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(METHOD_INDEX.Kulhawy) = True) OrElse
          (GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(METHOD_INDEX.SAFE) = True) Then
            ' The stress DAT file matters only for the two stress-based methods (Kulhawy, SAFE).
            Dim oIC As SYMENIAInitialConditions.INITIAL_CONDITIONS = InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_Stress, -1, -1)
            ' A missing stress condition returns False at once, so the PWP DAT check below is not
            ' reached in that case.
            If oIC Is Nothing Then
                Return False
            ElseIf (oIC.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DAT_FILE) OrElse
                   (oIC.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE) OrElse
                   (oIC.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.REFERENCE_LINK) Then
                Dim oDATFileStruct As EvneRa.Common.Slope_DEF.DATFILESTRUCTURE
                If Me.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                    oDATFileStruct = Me.slpSlope2D.DATFileStructure_Stress
                Else
                    oDATFileStruct = Me.slpSlope3D.DATFileStructure_Stress
                End If
                ' StatesSelectedCount must exceed 1; a single selected state is not treated as
                ' multiple iterations.
                If (oDATFileStruct IsNot Nothing) AndAlso (oDATFileStruct.AllStatesList IsNot Nothing) AndAlso (oDATFileStruct.StatesSelectedCount > 1) Then Return True
            End If
        End If

        '2. check Pwp.DAT file
        Dim oIC_PWP As SYMENIAInitialConditions.INITIAL_CONDITIONS = InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1)
        ' The PWP condition is examined whether or not the stress check ran, as long as that check
        ' did not return early.
        If oIC_PWP Is Nothing Then
            Return False
        ElseIf (oIC_PWP.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DAT_FILE) OrElse
               (oIC_PWP.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE) OrElse
               (oIC_PWP.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.REFERENCE_LINK) Then
            Dim oDATFileStruct As EvneRa.Common.Slope_DEF.DATFILESTRUCTURE
            If Me.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                oDATFileStruct = Me.slpSlope2D.DATFileStructure_PWP
            Else
                oDATFileStruct = Me.slpSlope3D.DATFileStructure_PWP
            End If
            If (oDATFileStruct IsNot Nothing) AndAlso (oDATFileStruct.AllStatesList IsNot Nothing) AndAlso (oDATFileStruct.StatesSelectedCount > 1) Then Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Reports whether cuckoo search is in use; the rule for deciding depends on SolrotorMode.
    ''' </summary>
    Public Function iscuckoosearchenabled() As Boolean

        Select Case Me.SolrotorMode
            Case SOLROTORModes.None
                ' Without SOLROTOR, the single global search method decides.
                If (GlobalModelSettings.SlopeAnalysisSettings.SearchMethod <> SEARCH_METHOD.CuckooSearch_Ellipsoid) Then
                    Return False
                Else
                    Return True
                End If
            Case SOLROTORModes.ThreeDimensional
                ' In SOLROTOR modes, cuckoo search is on if any slip plane found recursively selects
                ' it. An empty slip plane tree gives False.
                For Each slipPlane In Me.SlipPlanes.GetEntitiesRecursive(Of SYMENIAEntities.SlipPlane)()

                    If slipPlane.SearchMethods3d.SelectedMethod = SOLROTOR.SearchMethod3d.Cuckoo Then Return True
                Next
                Return False
            ' In 2D SOLROTOR mode, any slip plane selecting CuckooNonCirc turns it on; no slip
            ' planes gives False.
            Case SOLROTORModes.TwoDimensional
                For Each slipPlane In Me.SlipPlanes.GetEntitiesRecursive(Of SYMENIAEntities.SlipPlane)()
                    If (slipPlane.SearchMethods.SelectedMethod = SOLROTOR.SearchMethod.CuckooNonCirc) Then

                        Return True
                    End If
                Next
                Return False
            ' Any other SolrotorMode reports cuckoo search as off.
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns True only when advanced seismic analysis is enabled, its settings exist, Ky
    ''' calculation is off and displacement calculation is on. Missing settings give False.
    ''' </summary>
    Public Function IsEVNERANewmarkDisplacementEnabled() As Boolean
        If Not Me.GlobalModelSettings Is Nothing AndAlso
                            Not Me.GlobalModelSettings.SlopeAnalysisSettings Is Nothing Then
            ' Ky calculation takes precedence: with it on, the result is False even when
            ' displacement calculation is also enabled.
            If Me.GlobalModelSettings.SlopeAnalysisSettings.EnableAdvancedSeismic = True AndAlso
                   Not Me.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings Is Nothing AndAlso
                   Me.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings.EnableKyCalculation Then
                Return False
            ElseIf Me.GlobalModelSettings.SlopeAnalysisSettings.EnableAdvancedSeismic = True AndAlso
                    Not Me.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings Is Nothing Then
                If Me.GlobalModelSettings.SlopeAnalysisSettings.advancedSeismicAnalysisSettings.EnableDisplacementCalculation = True Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Stress is checked before PWP; either one with a selected state is enough. Both helpers
    ''' repeat the HasEvneRa test.
    ''' </summary>
    Public Function HasEVNERADATSpecification() As Boolean
        If HasEvneRa() = False Then Return False
        If HasEVNERAStressDATSpecification() = True Then Return True
        If HasEVNERAPWPDATSpecification() = True Then Return True
        Return False
    End Function


    ''' <summary>
    ''' True when EvneRa is present, the PWP condition is DAT-based, and its DAT structure for the
    ''' current dimension has at least one selected state.
    ''' </summary>
    Public Function HasEVNERAPWPDATSpecification() As Boolean
        If HasEvneRa() = False Then Return False

        Dim oIC_PWP As SYMENIAInitialConditions.INITIAL_CONDITIONS = InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_PWP, -1, -1)
        If oIC_PWP Is Nothing Then
            Return False
        ElseIf (oIC_PWP.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DAT_FILE) OrElse
           (oIC_PWP.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE) OrElse
           (oIC_PWP.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.REFERENCE_LINK) Then

            Dim oDATFileStruct As EvneRa.Common.Slope_DEF.DATFILESTRUCTURE
            If Me.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                oDATFileStruct = Me.slpSlope2D.DATFileStructure_PWP
            Else
                oDATFileStruct = Me.slpSlope3D.DATFileStructure_PWP
            End If

            ' At least one selected state is enough here, compared with more than one in
            ' HasEVNERAMultipleIterations.
            If (oDATFileStruct IsNot Nothing) AndAlso (oDATFileStruct.AllStatesList IsNot Nothing) AndAlso (oDATFileStruct.StatesSelectedCount > 0) Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True only when Kulhawy or SAFE is selected and the stress condition is a DAT-based type
    ''' whose structure has at least one selected state.
    ''' </summary>
    Public Function HasEVNERAStressDATSpecification() As Boolean
        If HasEvneRa() = False Then Return False

        '1. if user did not chosen a method which need a Stress.DAT
        If (GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(METHOD_INDEX.Kulhawy) = False) AndAlso
          (GlobalModelSettings.SlopeAnalysisSettings.blnAnalysisMethodSelected(METHOD_INDEX.SAFE) = False) Then Return False

        Dim oIC_Stress As SYMENIAInitialConditions.INITIAL_CONDITIONS = InitialCondition(SYMENIAInitialConditions.IC_VARIABLE_TYPE.EvneRa_Stress, -1, -1)
        If oIC_Stress Is Nothing Then
            Return False
        ElseIf (oIC_Stress.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.DAT_FILE) OrElse
               (oIC_Stress.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.ABSOLUTEPATH_DAT_FILE) OrElse
               (oIC_Stress.ICType = SYMENIAInitialConditions.INITIAL_CONDITION_TYPES.REFERENCE_LINK) Then

            Dim oDATFileStruct As EvneRa.Common.Slope_DEF.DATFILESTRUCTURE
            If Me.SystemType <> GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
                oDATFileStruct = Me.slpSlope2D.DATFileStructure_Stress
            Else
                oDATFileStruct = Me.slpSlope3D.DATFileStructure_Stress
            End If

            If (oDATFileStruct IsNot Nothing) AndAlso (oDATFileStruct.AllStatesList IsNot Nothing) AndAlso (oDATFileStruct.StatesSelectedCount > 0) Then Return True
        End If

        Return False
    End Function

    Public Function GetSoilForOneColumn(aColumn As EvneRa.S3D.Model.oneColumn) As OneSoil
        ' A baseSoilIndex of 0 or more marks a user-specified base soil; -1 means unset. The soil
        ' is looked up once and cached on the column.
        If aColumn.baseSoilIndex > -1 Then
            'column has user specified base soil - don't recompute it
            If aColumn.baseSoil Is Nothing Then aColumn.baseSoil = SoilByKey(aColumn.baseSoilIndex)
            Return aColumn.baseSoil
        Else
            'column base soil was not computed before or can change due to search rectangle movement
            With Me.slpSlope3D
                ' At -1 or below, the soil is recomputed on every call at the column's grid point (pX
                ' over nX at ix, pY over nY at iy). Nothing is cached here, because the search
                ' rectangle can move.
                Return aColumn.FindAndSetBaseSoil(Me, .pX(GlobalModelSettings.SlopeAnalysisSettings.nX, aColumn.ix), .pY(GlobalModelSettings.SlopeAnalysisSettings.nY, aColumn.iy), True)
            End With
        End If
    End Function


    ''' <summary>
    ''' Rebuilds the vertices of a 2D entry or exit range. A Point range gets 1 vertex; otherwise
    ''' LineIncrement vertices are used, with a minimum of 2. They are spaced evenly in X from
    ''' leftPoint to rightPoint and each one is placed on the sampled top ground.
    ''' </summary>
    Private Sub ValidateEntryOrExitLine2D(line As EvneRa.Common.Slope_DEF.EntryExitRangeLine)
        If line.RangeType = ENTRYEXIT_TYPE.Point Then
            line.nVertex = 1
        Else
            line.nVertex = Math.Max(2, line.LineIncrement)
        End If
        ' ReDim discards the old vertices; a sample that returns Nothing leaves that vertex as
        ' ReDim created it.
        ReDim line.pVertex(0 To line.nVertex - 1)

        ' For a single vertex, dx is 0, which avoids dividing by zero. Example: left X 0, right X
        ' 10, LineIncrement 5 gives 5 vertices and dx 2.5, so X is 0, 2.5, 5, 7.5 and 10.
        Dim dx = If(line.nVertex = 1, 0, (line.rightPoint.X - line.leftPoint.X) / (line.nVertex - 1))
        For i = 0 To line.nVertex - 1
            ' Both X and Y of each vertex come from the sampled ground point rather than from the
            ' computed X.
            Dim v = _groundSegmentsTop.SampleOnCache(line.leftPoint.X + i * dx)
            If v Is Nothing Then Continue For

            line.pVertex(i).X = v.X
            line.pVertex(i).Y = v.Y
        Next

        ' The end points take the elevations of the first and last vertex, so a Point range has
        ' both ends on the same vertex.
        line.leftPoint.Y = line.pVertex(0).Y
        line.rightPoint.Y = line.pVertex(line.nVertex - 1).Y
    End Sub

    ''' <summary>
    ''' Each line is optional; a missing entry or exit line is skipped.
    ''' </summary>
    Public Sub ValidateEntryAndExit2D()
        If slpSlope2D.SlipSurfaceEntryLine IsNot Nothing Then
            ValidateEntryOrExitLine2D(slpSlope2D.SlipSurfaceEntryLine)
        End If

        If slpSlope2D.SlipSurfaceExitLine IsNot Nothing Then
            ValidateEntryOrExitLine2D(slpSlope2D.SlipSurfaceExitLine)
        End If
    End Sub

    ''' <summary>
    ''' 3D counterpart of the 2D routine: vertex count and X spacing follow the same rules, but
    ''' elevations come from CompositeTopSurface at a Y chosen from the rotation settings.
    ''' </summary>
    Private Sub ValidateEntryOrExitLine3D(line As EvneRa.Common.Slope_DEF.EntryExitRangeLine)
        If line.RangeType = ENTRYEXIT_TYPE.Point Then
            line.nVertex = 1
        Else
            line.nVertex = Math.Max(2, line.LineIncrement)
        End If
        ReDim line.pVertex(0 To line.nVertex - 1)

        Dim dx = If(line.nVertex = 1, 0, (line.rightPoint.X - line.leftPoint.X) / (line.nVertex - 1))
        Dim x As Double
        Dim y As Double
        ' The rotated path is used only when rotation is enabled and slopeDirectionAngle is a
        ' number; a NaN angle falls back to the unrotated path.
        If GlobalModelSettings.SlopeAnalysisSettings IsNot Nothing AndAlso GlobalModelSettings.SlopeAnalysisSettings.RotationEnabled AndAlso Not Double.IsNaN(GlobalModelSettings.SlopeAnalysisSettings.slopeDirectionAngle) Then
            With GlobalModelSettings.SlopeAnalysisSettings
                For i = 0 To line.nVertex - 1
                    line.pVertex(i).X = line.leftPoint.X + i * dx
                    ' While the slope solver runs, X is used as it stands and Y is the midpoint of
                    ' the entry/exit Y range; otherwise the point (X, RotationOrigin.Y) is rotated
                    ' by minus RotationAngle about RotationOrigin into x and y before sampling.
                    If SlopeSolverIsRunning Then
                        line.pVertex(i).Y = CompositeTopSurface.GetInterpolatedElevation(line.leftPoint.X + i * dx, (slpSlope3D.EntryAndExit.Ymin + slpSlope3D.EntryAndExit.Ymax) / 2, False)
                    Else
                        SYMENIA.SYMENIAUtilities.Geometry.RotateZ(line.leftPoint.X + i * dx, .RotationOrigin.Y, .RotationOrigin, -.RotationAngle(), x, y)

                        line.pVertex(i).Y = CompositeTopSurface.GetInterpolatedElevation(x, y, False)
                    End If
                Next


            End With
        Else
            ' With Ydiv of 1 or less, the section sits at Ymin; otherwise it sits at mid range.
            ' Example: Ymin 0, Ymax 20 and Ydiv 4 give y2d 10, while Ydiv 1 gives 0.
            Dim y2d As Double = If(slpSlope3D.EntryAndExit.Ydiv <= 1, slpSlope3D.EntryAndExit.Ymin, (slpSlope3D.EntryAndExit.Ymin + slpSlope3D.EntryAndExit.Ymax) / 2)
            For i = 0 To line.nVertex - 1
                line.pVertex(i).X = line.leftPoint.X + i * dx
                line.pVertex(i).Y = CompositeTopSurface.GetInterpolatedElevation(line.pVertex(i).X, y2d, False)
            Next

        End If
        ' End-point elevations are copied from the first and last computed vertex.
        line.leftPoint.Y = line.pVertex(0).Y
        line.rightPoint.Y = line.pVertex(line.nVertex - 1).Y
    End Sub

    ''' <summary>
    ''' Both lines are passed without a Nothing test, so when EntryAndExit exists, both its entry
    ''' and exit lines must exist.
    ''' </summary>
    Public Sub ValidateEntryAndExit3D()
        If slpSlope3D.EntryAndExit IsNot Nothing Then
            ValidateEntryOrExitLine3D(slpSlope3D.EntryAndExit.SlipSurfaceEntryLine)
            ValidateEntryOrExitLine3D(slpSlope3D.EntryAndExit.SlipSurfaceExitLine)
        End If
    End Sub

    ''' <summary>
    ''' Sets the elevations of the 3D slope-search left and right points to the top of the surfaces
    ''' at their plan positions; only the Y values of those points change.
    ''' </summary>
    Public Sub Validate3DSlopeSearch()

        Dim highestSurface As OneSurface
        Dim p As SVCommon.Geometry.SIMPLE_2D_POINT_D
        If slpSlope3D.SlopeSearch IsNot Nothing Then
            highestSurface = Me.SurfaceInfoList.Item(Me.SurfaceInfoList.Count - 1)
            With Me.slpSlope3D.SlopeSearch
                p = .rightPoint
                p = .leftPoint
            End With

            ' With rotation active, each point's X is paired with RotationOrigin.Y and rotated by
            ' minus RotationAngle about RotationOrigin, and the surfaces are sampled at the
            ' rotated position.
            If GlobalModelSettings.SlopeAnalysisSettings IsNot Nothing AndAlso GlobalModelSettings.SlopeAnalysisSettings.RotationEnabled AndAlso Not Double.IsNaN(GlobalModelSettings.SlopeAnalysisSettings.slopeDirectionAngle) Then
                Dim x2 As Double
                Dim y2 As Double
                Dim x3 As Double
                Dim y3 As Double
                With GlobalModelSettings.SlopeAnalysisSettings
                    SYMENIA.SYMENIAUtilities.Geometry.RotateZ(slpSlope3D.SlopeSearch.leftPoint.X, .RotationOrigin.Y, .RotationOrigin, -.RotationAngle(), x2, y2)
                    SYMENIA.SYMENIAUtilities.Geometry.RotateZ(slpSlope3D.SlopeSearch.rightPoint.X, .RotationOrigin.Y, .RotationOrigin, -.RotationAngle(), x3, y3)
                    slpSlope3D.SlopeSearch.leftPoint.Y = GetTopElevationFromSurfaces(x2, y2, 0)
                    slpSlope3D.SlopeSearch.rightPoint.Y = GetTopElevationFromSurfaces(x3, y3, 0)
                End With

            Else

                ' Without rotation, both points are sampled at the midpoint of the search Y range;
                ' unlike the entry/exit lines, Ydiv is not consulted.
                Dim y1 As Double = (slpSlope3D.SlopeSearch.Ymin + slpSlope3D.SlopeSearch.Ymax) / 2
                slpSlope3D.SlopeSearch.leftPoint.Y = GetTopElevationFromSurfaces(slpSlope3D.SlopeSearch.leftPoint.X, y1, 0)
                slpSlope3D.SlopeSearch.rightPoint.Y = GetTopElevationFromSurfaces(slpSlope3D.SlopeSearch.rightPoint.X, y1, 0)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Reads RegionInfoList.Count directly, so the list must exist, unlike WellCount, which guards
    ''' against Nothing.
    ''' </summary>
    Public Function GetRegionCount() As Integer
        Return Me.RegionInfoList.Count
    End Function

    ''' <summary>
    ''' Zero-based range test; with 3 regions, indices 0 to 2 give True, while -1 and 3 give False.
    ''' </summary>
    Public Function HasOneRegion(regionIdex As Integer) As Boolean
        Return regionIdex > -1 AndAlso regionIdex < Me.RegionInfoList.Count
    End Function

    ''' <summary>
    ''' No range check here; callers can test the index with HasOneRegion first.
    ''' </summary>
    Public Function GetOneRegion(regionIdex As Integer) As OneRegion
        Return Me.RegionInfoList(regionIdex)
    End Function


End Class
End Namespace
