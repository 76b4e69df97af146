Imports System.Xml.Serialization
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF
Imports SYMENIA.SVSFEModels.EvneRa.Common.MaterialStrength

Namespace SVSFEModels.EvneRa.S2D.Model
#Region "Slice"
''' <summary>
''' the smallest element of a sliding mass
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class Slice2D
    ''' <summary>
    ''' Selection is not saved, so after loading every slice is unselected.
    ''' </summary>
    <XmlIgnore()> Public Selected As Boolean = False

    ''' <summary>
    ''' the left position of the slice
    ''' </summary>
    ''' <remarks></remarks>
    Public leftX As Double
  
    Public topLeftY As Double
    Public topleftGroundY As Double
    Public bottomLeftY As Double

  
    Public BottomCenterPoint As SIMPLE_2D_POINT_D
    Public TopCenterPoint As SIMPLE_2D_POINT_D

    Public TopCenterPointGround As SIMPLE_2D_POINT_D
    Public topLeftNoStrengthY As Double
    Public TopCenterPointNoStrength As SIMPLE_2D_POINT_D
    ''' <summary>
    ''' the width of the slices
    ''' width is the horizontal projection of the slice base length
    ''' </summary>
    ''' <remarks></remarks>
    Public Width As Double
    ''' <summary>
    ''' the height at the slice middle point (the middle point in the horizonal line)
    ''' </summary>
    ''' <remarks></remarks>
    Public MidHeight As Double

    '''<summary>
    ''' the index of the slice that will be used as base geometry definition slice
    ''' </summary>
    ''' <remarks></remarks>
    Public BaseSoilIndex As Integer
    ''' <summary>
    ''' the region index the slice belong to
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()> Public BaseRegionIndex As Integer

    ''' <summary>
    ''' the weight of the slice
    ''' </summary>
    ''' <remarks></remarks>
    Public weight As Double

    Public weightTimesKh As Double
    Public weightWithoutWater As Double

    ''' <summary>
    ''' These default to NaN, so arithmetic with them before they are set yields NaN rather than a
    ''' silent zero. BlastZoneIndex starts at -1, outside any list index.
    ''' </summary>
    Public DistanceToGround As Single = Single.NaN
    Public DisturbanceFactor As Single = Single.NaN
    Public BlastZoneIndex As Integer = -1

    ''' <summary>
    ''' the alfa angle of the slice segment (the base of the slice) lean to x-axis of world coordinate system...(use this alfa instead of alfa calculated based tan.)
    ''' </summary>
    ''' <remarks></remarks>
    Dim _alfa As Double
    <XmlIgnore()> Public Sin_alfa As Double
    <XmlIgnore()> Public Cos_alfa As Double

    ''' <summary>
    ''' Setting alfa also refreshes Sin_alfa and Cos_alfa, which are not saved. XmlSerializer loads
    ''' alfa through this setter, so the cached values come back after loading. Assign through the
    ''' property and never through _alfa, or the sine and cosine go stale.
    ''' </summary>
    Public Property alfa() As Double
        Set(ByVal v As Double)
            _alfa = v
            Sin_alfa = Math.Sin(v)
            Cos_alfa = Math.Cos(v)
        End Set
        Get
            ' Assigning to the property name sets the return value, so this getter returns _alfa.
            Alfa = _alfa
        End Get
    End Property

    Public BeddingAngle As Single = Single.NaN
    Public AnisotropyAngle As Single = Single.NaN

    ''' <summary>
    ''' bottom base length
    ''' </summary>
    ''' <remarks></remarks>
    Public baseLength As Double

    Public WaterPressureforRu As Double
    Public WaterPressuretforBBar As Double
    Public x As Double

    ''' <summary>
    ''' the anlge between the resultant force and the normal of slice bottom segment
    ''' </summary>
    ''' <remarks></remarks>
    Public f As Double

    ''' <summary>
    ''' R is the resultant force on the base of the slice
    ''' </summary>
    ''' <remarks></remarks>
    Public R As Double
    ''' <summary>
    ''' e is the vertical distance between the center of the slip circle and the R
    ''' </summary>
    ''' <remarks></remarks>
    Public e As Double
    Public u As Double
    Public Air As Double
    Public Suction As Double

    ''' <summary>
    ''' the sin and cos of the resulant force...this force includes force-load and soil weight
    ''' </summary>
    ''' <remarks></remarks>
    Public forceSin As Double
    Public forceCos As Double
    ''' <summary>
    ''' fi ===>for the ithline massV
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()> Public Vertical_Load_For_ExcessPWP_LineLoad As Double
    <XmlIgnore()> Public Vertical_Load_For_ExcessPWP_DistLoad As Double
    <XmlIgnore()> Public forceCosForOdinary As Double

    ''' <summary>
    ''' for ordinary method; the vertical and horizontal force applied on this slice
    '''   sum of(fvi)=0   for vertical direction;
    '''   sum of(fxi)=0   for horizontal direction
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()> Public SliceForcesList As List(Of SliceForceLoad) = New List(Of SliceForceLoad)

    ''' <summary>
    ''' diferent meaning for different method
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()> Public RienFOSDependent As Boolean

    ''' <summary>
    ''' for momentum balance method
    ''' have one more additional force : reinforced force along the inclined angle of reinforced anchor/micropile..
    ''' so....
    ''' the vertical and horizontal force applied on this slice
    '''   sum of(fvi+fvx)=0  for vertical
    '''   sum of(fxi+fx)=0   for horizontal
    ''' </summary>
    ''' <remarks></remarks>
    Public sForceV As Double
    Public sForceH As Double
   

    ''' <summary>
    ''' the top section distance to slice center ==h1
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()> Public sTopM As Double
    ''' <summary>
    ''' the bottom section distance to slice/block center ==h2
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()> Public sBotM As Double
    <XmlIgnore()> Public sForceHforOdinary As Double
    ''' <summary>
    ''' all the support (each support is one element of the list,,,if there is more than one support
    ''' for each slice_base ith supporte_list is nothing,,just one support involved) involved in this slice
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()> Public sliceReinforceList As List(Of SliceSupport)
    <XmlIgnore()> Public blnBasecomposite As Boolean = False

    ''' <summary>
    ''' X and Y force on the left slide of the slice
    ''' </summary>
    ''' <remarks></remarks>
    Public EL As Double
    Public XL As Double

    ''' <summary>
    ''' X and Y force on the right slide of the slice
    ''' </summary>
    ''' <remarks></remarks>
    Public ER As Double
    Public XR As Double

    ''' <summary>
    ''' normal force to slip surface of the slice
    ''' </summary>
    ''' <remarks></remarks>
    Public N As Double
    Public Sm As Double
    ''' <summary>
    ''' shear strength of the slice
    ''' </summary>
    ''' <remarks></remarks>
    Public S As Double

    ''' <summary>
    ''' for spencer method only
    ''' </summary>
    ''' <remarks></remarks>
    Public malfa As Double

    Public Fn As Double

    <XmlIgnore()> Public StressOnBase As StressOnBase
    Public ShearStength As Shear_Strength = New Shear_Strength
    Dim _Probability_Parameters As Double(,)
    Dim _UnitWeight_Prob_Values As Double(,)

    ''' <summary>
    ''' XmlSerializer cannot write two-dimensional arrays, so this property and the next must stay
    ''' XmlIgnore or building the serializer for this class fails.
    ''' </summary>
    <XmlIgnore()> Property Probability_Parameters() As Double(,)
        Get
            Return _Probability_Parameters
        End Get
        Set(ByVal value As Double(,))
            _Probability_Parameters = value
        End Set
    End Property

    <XmlIgnore()> Property UnitWeight_Prob_Values() As Double(,)
        Get
            Return _UnitWeight_Prob_Values
        End Get
        Set(ByVal value As Double(,))
            _UnitWeight_Prob_Values = value
        End Set
    End Property

    <XmlIgnore()> Public SpatialDistanceIndex As Integer

    <XmlIgnore()> Public Index_In_SoilInfoList As Integer
    ''' <summary>
    ''' This is also two-dimensional, so it must stay XmlIgnore.
    ''' </summary>
    <XmlIgnore()> Public LatinIndexAfter As Integer(,)
    ''' <summary>
    ''' the top elevation of the base layer
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()> Public BaseLayer_TopY As Double
    <XmlIgnore()> Public Sarma_Parameters As Sarma_Parameter

    Public LocalFoS As FoS_LOCAL
    Public SafeResult As SAFE_RESULTS

    <XmlIgnore()> Public RandomFielPropertyIndexList As ArrayList
    <XmlIgnore()> Public RandomFielValuesList As ArrayList
    <XmlIgnore()> Public DrawDown As RAPID_DRAWDOWN

    Public LiquefactionInfo As LIQUEFACTION_STRENGTH

    ''' <summary>
    ''' for FOF function to save effVerticalStress
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()> Public effVerticalStress As Double

    Public Sarma_Slice As NV_Slice

    ''' <summary>
    ''' -1 lies outside any valid index, so it is not confused with region 0.
    ''' </summary>
    <XmlIgnore()> Public noStrengthLayerRegionIndex As Integer = -1

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor, so keep this one.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub clearData()
        N = 0.0
    End Sub
    ''' <summary>
    ''' The clone carries only geometry: the left coordinates, Width, baseLength, alfa and part of
    ''' Sarma_Slice. Forces, strengths, points, weights and results start at their defaults.
    ''' </summary>
    Public Function Clone() As Slice2D
        Dim cloneSlice As New Slice2D

        cloneSlice.leftX = Me.leftX

        cloneSlice.bottomLeftY = Me.bottomLeftY
        cloneSlice.topleftGroundY = Me.topleftGroundY
        cloneSlice.topLeftY = Me.topLeftY
        cloneSlice.topLeftNoStrengthY = Me.topLeftNoStrengthY

        If Not Me.Sarma_Slice Is Nothing Then
            ' A new NV_Slice is built, so the copied numbers are independent of this slice. Its
            ' side strengths, point lists, water terms and polygon are left at their defaults.
            cloneSlice.Sarma_Slice = New NV_Slice
            cloneSlice.Sarma_Slice.bottomRightXi_1 = Me.Sarma_Slice.bottomRightXi_1
            cloneSlice.Sarma_Slice.bottomRightYi_1 = Me.Sarma_Slice.bottomRightYi_1
            cloneSlice.Sarma_Slice.topLeftXi = Me.Sarma_Slice.topLeftXi
            cloneSlice.Sarma_Slice.topRightXi_1 = Me.Sarma_Slice.topRightXi_1
            cloneSlice.Sarma_Slice.topRightYi_1 = Me.Sarma_Slice.topRightYi_1
            cloneSlice.Sarma_Slice.topRightNoStrengthYi_1 = Me.Sarma_Slice.topRightNoStrengthYi_1
            cloneSlice.Sarma_Slice.topRightGroundYi_1 = Me.Sarma_Slice.topRightGroundYi_1
            cloneSlice.Sarma_Slice.sideLineAnglei = Me.Sarma_Slice.sideLineAnglei
            cloneSlice.Sarma_Slice.sideLineAnglei_1 = Me.Sarma_Slice.sideLineAnglei_1

            cloneSlice.Sarma_Slice.userLineIndex = Me.Sarma_Slice.userLineIndex
            cloneSlice.Sarma_Slice.di = Me.Sarma_Slice.di
            cloneSlice.Sarma_Slice.di_1 = Me.Sarma_Slice.di_1
        End If

        cloneSlice.Width = Me.Width
        cloneSlice.baseLength = Me.baseLength
        ' Going through the alfa property also sets Sin_alfa and Cos_alfa on the clone.
        cloneSlice.alfa = Me.alfa
        Return cloneSlice
    End Function
   
End Class
<Serializable()> _
Public Class NV_Slice
    ''' <summary>
    ''' ==Xti
    ''' </summary>
    ''' <remarks></remarks>
    Public topLeftXi As Double

    Public xwi As Double
    Public ywi As Double
    ''' <summary>
    ''' depth for point(x=Xi,y=ywi)
    ''' </summary>
    ''' <remarks></remarks>
    Public di As Double
    Public PWi As Double

    ''' <summary>
    ''' dc  ...equal zero if line is veritcal...(ddi=-1 if line is Empty...)
    ''' </summary>
    ''' <remarks></remarks>
    Public sideLineAnglei As Double
    Public sideShearStengthi As Shear_Strength = New Shear_Strength
    Public sideMaterialsi As List(Of Integer)

    ''' <summary>
    ''' ==Xt...i+1
    ''' </summary>
    ''' <remarks></remarks>
    Public topRightXi_1 As Double
    Public bottomRightXi_1 As Double
    Public bottomRightYi_1 As Double

    ''' <summary>
    ''' ground Surface elevation  at topRight X
    ''' </summary>
    ''' <remarks></remarks>
    Public topRightGroundYi_1 As Double

    ''' <summary>
    ''' Both fields on this line are Double.
    ''' </summary>
    Public topRightYi_1, topRightNoStrengthYi_1 As Double

    Public xwi_1 As Double
    Public ywi_1 As Double

    ''' <summary>
    ''' depth for point(x=Xt...,y=ywi_1)
    ''' </summary>
    ''' <remarks></remarks>
    Public di_1 As Double
    Public PWi_1 As Double

    ''' <summary>
    '''  dc  ...equal zero if line is veritcal...(ddi_1=-1 if line is Empty...)
    ''' </summary>
    ''' <remarks></remarks>
    Public sideLineAnglei_1 As Double
    Public sideShearStengthi_1 As Shear_Strength = New Shear_Strength
    Public sideMaterialsi_1 As List(Of Integer)

    Public boundaryPointsi As List(Of SIMPLE_2D_POINT_D)
    Public lengthBetweenBoundaryPointsi As List(Of Double)
    Public boundaryPointsi_1 As List(Of SIMPLE_2D_POINT_D)
    Public lengthBetweenBoundaryPointsi_1 As List(Of Double)

    Public WV As Double
    Public WH As Double

    Public userLineIndex As Integer = -1

    Public polyPoints As Polygon2d

End Class

#End Region
#Region "SlidingMass.Include.Slices"
<Serializable()> _
Public Class SlidingMass2D
    ''' <summary>
    ''' The short element names S, C, M, MF and the others below form the saved file format;
    ''' renaming them stops existing files from loading.
    ''' </summary>
    <XmlArray("Slices")> <XmlArrayItem("S", GetType(Slice2D))> Public slices As List(Of Slice2D) = New List(Of Slice2D)
    <XmlElement("C")> Public RotationCenter As SIMPLE_2D_POINT_D
    Public SlipRadius As Double
    <XmlElement("M")> Public methodIndex As Constant.METHOD_INDEX
    <XmlElement("MF")> Public MFFoS As MF_FoS
    <XmlElement("MF_Lowest")> Public MFFoS_Lowest_Liquefaction As MF_FoS
    Public aFullySpecifiedSurface As FullySpecified_Surface
    Public EntryPoint As SIMPLE_2D_POINT_D
    Public ExitPoint As SIMPLE_2D_POINT_D
    Public Crack4Points As Crack4Point

    <XmlElement("TFM")> Public TensionFandMValue As TensionCrackForceAndMoment
    <XmlElement("TF")> Public TotalMassInfo As TOTAL_MASS_INFO
    <XmlIgnore()> Public GridIndex As Grid_Index

    ''' <summary>
    ''' the value of the spatially variation of the unit weight for the sliding mass
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore()> Public SpatialDistances As ArrayList()

    Public blnCircular As Boolean = False
    Public blnComposite As Boolean = False

    <XmlIgnore()> Public maxDepth As Double

    'It is true if Pervious Slice Is Above Crack Line
    <XmlIgnore()> Public blnPerviousSliceIsAboveCrackLine As Boolean

    'It is True if current Slice Is Above Crack Line
    <XmlIgnore()> Public blnCurrentSliceIsAboveCrackLine As Boolean
    <XmlIgnore()> Public shearStrengthTemp As Shear_Strength = New Shear_Strength

    ' for BISHOP VERTICAL STRESS
    <XmlIgnore()> Public xLeft As Double
    <XmlIgnore()> Public xRight As Double

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor, so keep this one.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Empties the slices and the surface but keeps RotationCenter, SlipRadius, methodIndex and the
    ''' entry and exit points.
    ''' </summary>
    Public Sub Clear()
        MFFoS.ValidFoS = False
        MFFoS.HaveSolution = False

        Me.blnCircular = False
        Me.blnComposite = False

        Me.aFullySpecifiedSurface = Nothing
        Me.slices.Clear()
    End Sub

    ''' <summary>
    ''' Only N is reset on each slice; every other result field keeps its value from the previous
    ''' run.
    ''' </summary>
    Public Sub clearPreviousMethodRunData()
        For Each slice As Slice2D In Me.slices
            slice.clearData()
        Next
    End Sub
    Public Sub ClearSelectionState()
        For Each slice As Slice2D In Me.slices
            slice.Selected = False
        Next
    End Sub
    ''' <summary>
    ''' Returns -1 when no slice is selected or the list is empty.
    ''' </summary>
    Public Function GetFirstSelectedSlice() As Integer
        For i As Integer = 0 To Me.slices.Count - 1
            If Me.slices(i).Selected Then
                Return i
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Slices and the fully specified surface are cloned one by one, while the other members are
    ''' assigned as they are, so whether they are shared depends on their types. TensionFandMValue,
    ''' TotalMassInfo, MFFoS_Lowest_Liquefaction and the XmlIgnore working fields are not carried
    ''' over.
    ''' </summary>
    Public Function Clone() As SlidingMass2D
        Dim aCompositeSlidingMass As New SlidingMass2D
        aCompositeSlidingMass.MFFoS = Me.MFFoS
        aCompositeSlidingMass.RotationCenter = Me.RotationCenter
        aCompositeSlidingMass.SlipRadius = Me.SlipRadius
        aCompositeSlidingMass.blnCircular = Me.blnCircular
        aCompositeSlidingMass.blnComposite = Me.blnComposite
        aCompositeSlidingMass.methodIndex = Me.methodIndex
        aCompositeSlidingMass.EntryPoint = Me.EntryPoint
        aCompositeSlidingMass.ExitPoint = Me.ExitPoint
        aCompositeSlidingMass.Crack4Points = Me.Crack4Points
        aCompositeSlidingMass.GridIndex = Me.GridIndex
        If Not Me.aFullySpecifiedSurface Is Nothing Then
            aCompositeSlidingMass.aFullySpecifiedSurface = Me.aFullySpecifiedSurface.Clone
        End If
        For i As Integer = 0 To Me.slices.Count - 1
            aCompositeSlidingMass.slices.Add(Me.slices(i).Clone)
        Next
        Return aCompositeSlidingMass
    End Function
End Class
#End Region
#Region "Slope_2D"
''' <summary>
''' slope model..include geometry definitions and load fields
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class Slope2D

    ''' <summary>
    ''' Top side,most left point of the model
    ''' </summary>
    ''' <remarks></remarks>
    Public AxisPoint As AXIS_POINT

    ''' <summary>
    ''' the unit is in kN/m
    ''' </summary>
    ''' <remarks></remarks>
    <XmlArray("LineLoads")> <XmlArrayItem("LL", GetType(LineLoad))> Public LineLoadList As List(Of LineLoad)

    ''' <summary>
    ''' list of the distributed forces
    ''' </summary>
    ''' <remarks></remarks>
    <XmlArray("DistributedLoads")> <XmlArrayItem("DL", GetType(DistributedLoad))> Public DistributedLoadList As List(Of DistributedLoad)

    ''' <summary>
    ''' the slope has tension crack if it is True, otherwise it is false
    ''' </summary>
    ''' <remarks></remarks>
    Public blnTensionCrack As Boolean = False
    Public TensionCracks As TensionCrack

    '''<summary>
    ''' Show user region limit of the slope
    ''' and the extend of the shear failure region
    ''' </summary>
    ''' <remarks></remarks>
    Public SlopeLimit As Slope_DEF.SlopeLimit = New Slope_DEF.SlopeLimit
    ''' <summary>
    ''' the last model will select, for where the WaterLine intersected with the groundsurface...
    ''' the line will be treated as slope 
    ''' </summary>
    ''' <remarks></remarks>
    Public SlopeLimitList As List(Of Slope_DEF.SlopeLimit) = New List(Of Slope_DEF.SlopeLimit)
    Public CenterRadiusGrid As CenterRadiusSurfaceGrid = Nothing
    ''' <summary>
    ''' users defined surfaces for FULLY SPECIFIED:{ FOR CHINA}
    ''' </summary>
    ''' <remarks></remarks>
    <XmlArray("FullySpecifinedLine")> <XmlArrayItem("FullL", GetType(FullySpecified_Surface))> Public FullySpecifiedSurfaceList As List(Of FullySpecified_Surface)

    ''' <summary>
    ''' the sildiing surfaces of the slopeFullySpecified_Surface from users choose 3 points to define
    ''' </summary>
    ''' <remarks></remarks>
    <XmlArray("Three_Points_Slip_Surfaces")> <XmlArrayItem("T", GetType(Circular_Surface))> Public ThreePointsSlipSurfaceList As List(Of Circular_Surface)
    ''' <summary>
    ''' the sildiing surfaces of the slopeFullySpecified_Surface from users choose center and radius define
    ''' </summary>
    ''' <remarks></remarks>
    <XmlArray("Center_And_Radius_Slip_Surfaces")> <XmlArrayItem("C", GetType(Circular_Surface))> Public CenterAndRadiusSlipSurfaceList As List(Of Circular_Surface)

    ''' <summary>
    ''' the index which have been selected from the fulid specified list
    ''' </summary>
    ''' <remarks></remarks>
    Public FullySpecifiedSelectedIndex_L As Integer
    Public FullySpecifiedSelectedIndex_C As Integer
    Public FullySpecifiedSelectedIndex_T As Integer

    ''' <summary>
    ''' These search definitions start as Nothing and stay Nothing when a loaded file lacks them, so
    ''' check before use.
    ''' </summary>
    Public BlockSearch As BlockSearch = Nothing
    Public BlockSearchGrid As BlockSlipSurfaceGrid = Nothing
    Public DiscretePoints As DiscretePoints = Nothing

    ''' <summary>
    ''' Only SupportList and supportPropertyList are written to the file; this list is not saved.
    ''' </summary>
    <XmlIgnore> Public SupportList_Involved As List(Of SUPPORT)
    ''' <summary>
    ''' The names given in XmlArray and XmlArrayItem are stored in saved files exactly as written,
    ''' so changing them, spelling included, stops existing files from loading.
    ''' </summary>
    <XmlArray("Support")> <XmlArrayItem("Sup", GetType(SUPPORT))> Public SupportList As List(Of SUPPORT)
    <XmlArray("supportProperty")> <XmlArrayItem("SupportP", GetType(SUPPORT_PROPERTIES))> Public supportPropertyList As List(Of SUPPORT_PROPERTIES)

    Public SlipSurfaceEntryLine As EntryExitRangeLine
    Public SlipSurfaceExitLine As EntryExitRangeLine

    Public slipSurfaceRangeRadiusIncr As Integer = 3

    <XmlIgnore> Public DATFileStructure_Stress As DATFILESTRUCTURE
    <XmlIgnore> Public DATFileStructure_PWP As DATFILESTRUCTURE
    <XmlIgnore> Public DATFileStructure_PAP As DATFILESTRUCTURE

    ''' <summary>
    ''' finite element  based....
    ''' the check box selected Pore Pressure for each iteration 
    ''' </summary>
    ''' <remarks></remarks>
    Public IterationsSelected_PWP As List(Of Boolean) = New List(Of Boolean)

    ''' <summary>
    ''' finite element  based....
    ''' the check box selected Total stress for each iteration 
    ''' </summary>
    ''' <remarks></remarks>
    Public IterationsSelected_Stress As List(Of Boolean) = New List(Of Boolean)
    Dim _friendlyDescription_To_Show As String = ""
    <XmlIgnore> Property friendlyDescription_To_Show() As String
        Get
            Return _friendlyDescription_To_Show
        End Get
        Set(ByVal value As String)
            _friendlyDescription_To_Show = value
        End Set
    End Property

    ''' <summary>
    ''' for fof functions
    ''' </summary>
    ''' <remarks></remarks>
    <XmlIgnore> Public InterWTLineSegments As List(Of Double)
    ''' <summary>
    ''' These start empty and are not saved, so they must be rebuilt after loading.
    ''' </summary>
    <XmlIgnore> Public bedRockLayerRegionIndexes As List(Of Integer) = New List(Of Integer)
    <XmlIgnore> Public FluidLayerRegionIndexes As List(Of Integer) = New List(Of Integer)

    Public euroCode As Common.Eurocode7

    ''' <summary>
    ''' for sarma method only...
    ''' </summary>
    <XmlIgnore> Public OrderedGroundSurfacePointList As List(Of SIMPLE_2D_POINT_D)

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor, so keep this one.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The limits are written into theSource.slpSlope2D.SlopeLimit, not into this instance unless
    ''' the two are the same object. They start at opposite extremes so that the first ground point
    ''' replaces all four. If the loop reads no edge, they stay at those extremes.
    ''' </summary>
    Public Sub FindLimitXYofSlope(ByVal theSource As SYMENIAFrontEndModelSource)

        theSource.slpSlope2D.SlopeLimit.PtLeftLower.X = Double.MaxValue
        theSource.slpSlope2D.SlopeLimit.PtLeftLower.Y = Double.MaxValue
        theSource.slpSlope2D.SlopeLimit.PtLeftUpper.X = Double.MaxValue
        theSource.slpSlope2D.SlopeLimit.PtLeftUpper.Y = Double.MinValue
        theSource.slpSlope2D.SlopeLimit.PtRightLower.X = Double.MinValue
        theSource.slpSlope2D.SlopeLimit.PtRightLower.Y = Double.MaxValue
        theSource.slpSlope2D.SlopeLimit.PtRightUpper.X = Double.MinValue
        theSource.slpSlope2D.SlopeLimit.PtRightUpper.Y = Double.MinValue
        ' The loop starts at entry 1, so entry 0 of GroundSurfaceEdgeList is not read. The stored
        ' edge numbers are one-based, hence the -1 when indexing EdgeList.
        For i As Integer = 1 To theSource.GroundSurfaceEdgeList.Count - 1
            Dim TheEdge As GeneralDEF.Edge = theSource.EdgeList(theSource.GroundSurfaceEdgeList(i) - 1)
            GetTheLimitXY_One_Point(theSource.slpSlope2D.SlopeLimit, TheEdge.Point1)
            GetTheLimitXY_One_Point(theSource.slpSlope2D.SlopeLimit, TheEdge.Point2)
        Next
    End Sub
    ''' <summary>
    ''' PtLeftUpper.X and PtRightUpper.X carry the smallest and largest X seen so far. A point at a
    ''' new extreme X replaces both the upper and the lower point on that side. A point at the same
    ''' X only moves the upper one up or the lower one down. Example: (0,5), (0,2) and (3,9) give
    ''' left upper (0,5), left lower (0,2), and right upper and lower both (3,9).
    ''' </summary>
    Private Sub GetTheLimitXY_One_Point(ByRef TheSlopeLimit As Slope_DEF.SlopeLimit, ByVal aPoint As SIMPLE_2D_POINT_D)
        ' One point can update both sides, and the first point always does.
        If (aPoint.X <= TheSlopeLimit.PtLeftUpper.X) Then
            If aPoint.X = TheSlopeLimit.PtLeftUpper.X Then
                'use Y value to select the highest point
                If aPoint.Y >= TheSlopeLimit.PtLeftUpper.Y Then
                    TheSlopeLimit.PtLeftUpper = aPoint
                End If
                'use Y value to select the lowest point
                If aPoint.Y <= TheSlopeLimit.PtLeftLower.Y Then
                    TheSlopeLimit.PtLeftLower = aPoint
                End If
            Else
                TheSlopeLimit.PtLeftUpper = aPoint
                TheSlopeLimit.PtLeftLower = aPoint
            End If
        End If

        If aPoint.X >= TheSlopeLimit.PtRightUpper.X Then
            If aPoint.X = TheSlopeLimit.PtRightUpper.X Then

                'use Y value to select the highest point
                If aPoint.Y >= TheSlopeLimit.PtRightUpper.Y Then
                    TheSlopeLimit.PtRightUpper = aPoint
                End If
                'use Y value to select the lowest point
                If aPoint.Y <= TheSlopeLimit.PtRightLower.Y Then
                    TheSlopeLimit.PtRightLower = aPoint
                End If
            Else
                TheSlopeLimit.PtRightUpper = aPoint
                TheSlopeLimit.PtRightLower = aPoint
            End If
        End If
    End Sub
    ''' <summary>
    ''' Both range lines must be valid for the given direction before their order is compared, and
    ''' only leftPoint.X of each is compared. Equal X returns False, and any direction other than
    ''' the two handled also returns False.
    ''' </summary>
    Public Function IsEntryExitValid(ByVal slipSurfaceDirection As Constant.SLOPE_DIRECTION) As Boolean
        If SlipSurfaceEntryLine.IsValid(slipSurfaceDirection) = False Then
            Return False
        End If
        If SlipSurfaceExitLine.IsValid(slipSurfaceDirection) = False Then
            Return False
        End If
        If (slipSurfaceDirection = Constant.SLOPE_DIRECTION.Left_To_Right) Then
            Return (SlipSurfaceEntryLine.leftPoint.X < SlipSurfaceExitLine.leftPoint.X)
        ElseIf (slipSurfaceDirection = Constant.SLOPE_DIRECTION.Right_To_Left) Then
            Return (SlipSurfaceEntryLine.leftPoint.X > SlipSurfaceExitLine.leftPoint.X)
        Else
            Return False
        End If
    End Function

End Class
#End Region
End Namespace
