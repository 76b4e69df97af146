' Holds one well or pump in the front-end model: its location, screen geometry, meshing settings
' and, for each of four analyses (flux, heat, air flow, chemical), a source type plus a value
' given as a constant, a time table or an expression. The model-source constructor seeds defaults
' from the unit system, the transient flag and the solver. CalcCood moves the well onto the model
' domain and its top surface; CalcDepth then reconciles Depth, Length and BottomElevation for the
' chosen InputType; GeneratePointsForScreenMesh samples the screen between the resulting top and
' bottom. The class is XML-serialized, and a group of write-only string properties read single
' values on load and spread them into the per-analysis fields. IsCurrentWellValid checks that the
' selected source for one analysis has usable input, and ToEntity wraps the well in a display
' entity.
Imports System.Xml.Serialization
Imports System.Xml
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.SYMENIAEntities
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.GlobalSettings

Namespace SVSFEModels
	''' <summary>
	''' The XML root element is named WellPump, not after the class, so stored files depend on that
	''' exact string.
	''' </summary>
	<Serializable(), XmlRoot("WellPump")> _
Public Class OneWellPump
		Implements ICloneable

		''' <summary>
		''' Marks a well that has no ID yet. The WellPumpID getter throws while the field holds this
		''' value, so callers should test IsValidID first.
		''' </summary>
		Public Const InvalidID As Integer = -1
#Region "Public Constants"
		''' <summary>
		''' Says how a quantity is supplied. The numeric values matter: the string setters match
		''' "0", "1" and "2", and the DataType setter casts an integer straight into this enum.
		''' </summary>
		<Serializable()> Public Enum DATA_TYPE
			CONSTANT = 0
			DATA = 1
			EXPRESSION = 2

		End Enum
		''' <summary>
		''' Values 0 to 2 match the text accepted by the SourceType setter.
		''' </summary>
		<Serializable()> Public Enum SOURCE_TYPE
			USER_RATE = 0
			REVIEW_BY_PRESSURE = 1
			Head_BOUNDARY_CONDITION = 2
		End Enum
		''' <summary>
		''' Numbering starts at 1. CalcDepth branches on these three values and does nothing for any
		''' other value.
		''' </summary>
		<Serializable()> Public Enum WELL_INPUT_TYPE
			BY_DEPTH = 1
			BY_ELEVATION = 2
			BY_SURFACE = 3
		End Enum
		''' <summary>
		''' THERMOSYPHON counts as valid only when ThermosyphonIndex has been set above -1.
		''' </summary>
		<Serializable()> Public Enum SVHEAT_SOURCE_TYPE
			USER_RATE = 0
			THERMOSYPHON = 1
			TEMPERATURE_BOUNDARY_CONDITION = 2
		End Enum
		''' <summary>
		''' There is no value 1, so the boundary condition keeps the number 2 used by the other
		''' source enums. The matching string setter ignores "1".
		''' </summary>
		<Serializable()> Public Enum SVAIR_SOURCE_TYPE
			USER_RATE = 0
			AIRPRESSURE_BOUNDARY_CONDITION = 2
		End Enum
		<Serializable()> Public Enum SVCHEM_SOURCE_TYPE
			USER_RATE = 0
			CONCENTRATION_BOUNDARY_CONDITION = 2
		End Enum
#End Region

#Region "Constructors"
		''' <summary>
		''' Needed by the XML serializer. It leaves only the field initialisers in force: an invalid
		''' ID, USER_RATE sources and DATA types.
		''' </summary>
		Public Sub New()

		End Sub

		''' <summary>
		''' Takes a fresh ID from the model source, then applies defaults that depend on that model.
		''' </summary>
		Public Sub New(svDataSource As SYMENIAFrontEndModelSource)
			_WellPumpID = svDataSource.GetUniqueIndexID()
			' A steady-state problem gets CONSTANT for all eight data types. A transient problem
			' keeps the DATA default from the field initialisers.
			If Not svDataSource.TransientProblem Then
				Me.WellSVFluxDataType = OneWellPump.DATA_TYPE.CONSTANT
				Me.WellSVFluxHeadType = OneWellPump.DATA_TYPE.CONSTANT
				Me.WellSVAirFlowDataType = OneWellPump.DATA_TYPE.CONSTANT
				Me.WellSVAirFlowUaType = OneWellPump.DATA_TYPE.CONSTANT
				Me.WellSVHeatDataType = OneWellPump.DATA_TYPE.CONSTANT
				Me.WellSVHeatTeType = OneWellPump.DATA_TYPE.CONSTANT
				Me.WellChemFluxDataType = OneWellPump.DATA_TYPE.CONSTANT
				Me.WellChemFluxCType = OneWellPump.DATA_TYPE.CONSTANT
			End If
			' Non-metric units get three times the metric W and LineMeshSpacing values.
			If svDataSource.GetUnitType() = GeneralDEF.UNIT_TYPE.METRIC Then
				W = 0.1
				LineMeshSpacing = 1
			Else
				W = 0.3
				LineMeshSpacing = 3
			End If
			MeshGrowthCoefficient = 0.5
			' Under the GP solver, all four analyses start as boundary conditions instead of user
			' rates.
			If svDataSource.CurrentSolver() = SOLVER.GP Then
				Me._source_type = SOURCE_TYPE.Head_BOUNDARY_CONDITION
				Me._SVHeat_source_type = SVHEAT_SOURCE_TYPE.TEMPERATURE_BOUNDARY_CONDITION
				Me._SVAir_source_type = SVAIR_SOURCE_TYPE.AIRPRESSURE_BOUNDARY_CONDITION
				Me._SVChem_source_type = SVCHEM_SOURCE_TYPE.CONCENTRATION_BOUNDARY_CONDITION
			End If
		End Sub
#End Region

		''' <summary>
		''' Returns a copy made by the shared utility helper, cast back to this type. What gets
		''' copied is decided by that helper.
		''' </summary>
		Public Function Clone() As Object Implements ICloneable.Clone
			Return (CType(SYMENIAUtilities.Miscelllaneous.CloneObject(Me), OneWellPump))
		End Function

		Public Sub clear()

		End Sub

#Region "Members"
		''' <summary>
		''' Stays at InvalidID until the model-source constructor or the WellPumpID setter assigns a
		''' value.
		''' </summary>
		Private _WellPumpID As Integer = InvalidID
		Private _ShowWellPump As Boolean = True
		Private _isSelected As Boolean = False
		Private _InputType As WELL_INPUT_TYPE = OneWellPump.WELL_INPUT_TYPE.BY_DEPTH


		Private _lineKey As Integer = 194
		Private _screenLineKey As Integer = 193
		Private _Name As String
		Private _Diameter As Double = 0.2
		Private _source_type As SOURCE_TYPE = SOURCE_TYPE.USER_RATE
		Private _SVHeat_source_type As SVHEAT_SOURCE_TYPE = SVHEAT_SOURCE_TYPE.USER_RATE
		Private _SVAir_source_type As SVAIR_SOURCE_TYPE = SVAIR_SOURCE_TYPE.USER_RATE
		Private _SVChem_source_type As SVCHEM_SOURCE_TYPE = SVCHEM_SOURCE_TYPE.USER_RATE
		''' <summary>
		''' These values are kept as Single, so a Double assigned through the properties loses
		''' precision. RateValue writes the four rate values at once.
		''' </summary>
		Private _SVFluxRateValue As Single
		Private _SVHeatRateValue As Single
		Private _SVAirFlowRateValue As Single
		Private _ChemFluxRateValue As Single
		Private _SVFluxHeadValue As Single
		Private _SVHeatTeValue As Single
		Private _SVAirFlowUaValue As Single
		Private _ChemFluxCValue As Single
		''' <summary>
		''' Expression text for each quantity. Its use is governed by the matching DATA_TYPE field.
		''' </summary>
		Private _SVFluxRateExpression As String
		Private _SVHeatRateExpression As String
		Private _SVAirFlowRateExpression As String
		Private _ChemFluxRateExpression As String
		Private _SVFluxHeadExpression As String
		Private _SVHeatTeExpression As String
		Private _SVAirFlowUaExpression As String
		Private _ChemFluxCExpression As String
		''' <summary>
		''' -1 means no thermosyphon is chosen. IsCurrentWellValid rejects the THERMOSYPHON heat
		''' source while this is -1.
		''' </summary>
		Private _thermosyphonIndex As Integer = -1
		''' <summary>
		''' Each DATA_TYPE field sits beside its table. Because the default is DATA, a well built
		''' without the model-source constructor fails IsCurrentWellValid until its table has at
		''' least two rows.
		''' </summary>
		Private _SVFluxData_type As DATA_TYPE = DATA_TYPE.DATA
		''' <summary>
		''' These public arrays may be Nothing. The count properties further down treat Nothing as
		''' zero rows.
		''' </summary>
		<XmlArray("SVFluxRateData"), XmlArrayItem("RateDatum")> Public SVFluxRateData() As WP_Rate_Time
		Private _SVFluxHead_type As DATA_TYPE = DATA_TYPE.DATA
		<XmlArray("SVFluxHeadData"), XmlArrayItem("HeadDatum")> Public SVFluxHeadData() As WP_Rate_Time
		Private _SVHeatData_type As DATA_TYPE = DATA_TYPE.DATA
		<XmlArray("SVHeatRateData"), XmlArrayItem("RateDatum")> Public SVHeatRateData() As WP_Rate_Time
		Private _SVHeatTe_type As DATA_TYPE = DATA_TYPE.DATA
		<XmlArray("SVHeatTeData"), XmlArrayItem("ValueDatum")> Public SVHeatTeData() As WP_Rate_Time
		Private _SVAirFlowData_type As DATA_TYPE = DATA_TYPE.DATA
		<XmlArray("SVAirflowRateData"), XmlArrayItem("RateDatum")> Public SVAirFlowRateData() As WP_Rate_Time
		Private _SVAirFlowUa_type As DATA_TYPE = DATA_TYPE.DATA
		<XmlArray("SVAirFlowUaData"), XmlArrayItem("ValueDatum")> Public SVAirFlowUaData() As WP_Rate_Time
		Private _ChemFluxData_type As DATA_TYPE = DATA_TYPE.DATA
		''' <summary>
		''' Element names differ in casing between tables (CHEMFLUXRateData here), and they must
		''' match saved files exactly.
		''' </summary>
		<XmlArray("CHEMFLUXRateData"), XmlArrayItem("RateDatum")> Public ChemFluxRateData() As WP_Rate_Time
		Private _ChemFluxC_type As DATA_TYPE = DATA_TYPE.DATA
		<XmlArray("ChemFluxCData"), XmlArrayItem("ValueDatum")> Public ChemFluxCData() As WP_Rate_Time
		Public ApplySVFlux As Boolean = False
		Public ApplySVHeat As Boolean = False
		Public ApplySVAirFlow As Boolean = False
		Public ApplyChemFlux As Boolean = False

		''' <summary>
		''' Paired with _MinHeadConstraint, which starts at Double.MinValue, the lowest Double.
		''' </summary>
		Public ApplyMinHeadConstraint As Boolean = True

		''' <summary>
		''' In 3D, Z is the ground elevation at (X, Y). In 2D, Y plays that vertical role, as
		''' CalcCood and the screen elevation methods show.
		''' </summary>
		Private _X As Double
		Private _Y As Double
		Private _Z As Double
		Private _ready As Boolean = False
		''' <summary>
		''' Depth is measured down from the ground to the screen bottom, and Length up from that
		''' bottom. The screen top is therefore ground - Depth + Length.
		''' </summary>
		Private _Depth As Double
		Private _Length As Double
		Private _LineMeshSpacing As Double
		''' <summary>
		''' Exposed only as text through GrowFactorFromSVM. A value of 0 means no grow factor was
		''' given.
		''' </summary>
		Private _GrowFactor As Double
		Private _MeshGrowthCoefficient As Double
		Private _W As Double
		Private _Elevation As Double
		''' <summary>
		''' Surface indices used only by the BY_SURFACE branch of CalcDepth, in 3D.
		''' </summary>
		Private _SurfaceBegin As Integer
		Private _SurfaceEnd As Integer
		''' <summary>
		''' Cached results of CalcCood and CalcDepth. They are not serialized, so they must be
		''' recomputed after a load.
		''' </summary>
		Private _TopElevation As Double
		Private _BottomElevation As Double
		Private _MinHeadConstraint As Double = Double.MinValue

#End Region

		''' <summary>
		''' Kept out of the XML, so these start empty after deserialization.
		''' </summary>
		<XmlIgnore()> Public Positions3D1 As Polygon3d = New Polygon3d()
		<XmlIgnore()> Public Positions3D2 As Polygon3d = New Polygon3d()
#Region "Property"
		''' <summary>
		''' All four overloads return a translated label and return an empty string for any value
		''' outside their enum.
		''' </summary>
		Public Shared Function GetSourceTypeTitle(theSourceType As SOURCE_TYPE) As String
			Select Case theSourceType
				Case SOURCE_TYPE.USER_RATE
					Return GlobalSettings.Language.Translate("TR_Rate")
				Case SOURCE_TYPE.Head_BOUNDARY_CONDITION
					Return GlobalSettings.Language.Translate("TR_Head")
				Case SOURCE_TYPE.REVIEW_BY_PRESSURE
					Return GlobalSettings.Language.Translate("TR_ReviewByPressure")
				Case Else
					Return ""
			End Select
		End Function
		Public Shared Function GetSourceTypeTitle(theSourceType As SVHEAT_SOURCE_TYPE) As String
			Select Case theSourceType
				Case SVHEAT_SOURCE_TYPE.USER_RATE
					Return GlobalSettings.Language.Translate("TR_Rate")
				Case SVHEAT_SOURCE_TYPE.TEMPERATURE_BOUNDARY_CONDITION
					Return GlobalSettings.Language.Translate("TR_Temperature")
				Case SVHEAT_SOURCE_TYPE.THERMOSYPHON
					Return GlobalSettings.Language.Translate("TR_Thermosyphon")
				Case Else
					Return ""
			End Select
		End Function
		Public Shared Function GetSourceTypeTitle(theSourceType As SVAIR_SOURCE_TYPE) As String
			Select Case theSourceType
				Case SVAIR_SOURCE_TYPE.USER_RATE
					Return GlobalSettings.Language.Translate("TR_Rate")
				Case SVAIR_SOURCE_TYPE.AIRPRESSURE_BOUNDARY_CONDITION
					Return GlobalSettings.Language.Translate("TR_AirPressure")
				Case Else
					Return ""
			End Select
		End Function
		Public Shared Function GetSourceTypeTitle(theSourceType As SVCHEM_SOURCE_TYPE) As String
			Select Case theSourceType
				Case SVCHEM_SOURCE_TYPE.USER_RATE
					Return GlobalSettings.Language.Translate("TR_Rate")
				Case SVCHEM_SOURCE_TYPE.CONCENTRATION_BOUNDARY_CONDITION
					Return GlobalSettings.Language.Translate("TR_Concentration")
				Case Else
					Return ""
			End Select
		End Function

		Public Shared Function GetDataTypeTitle(theDataType As DATA_TYPE) As String
			Select Case theDataType
				Case DATA_TYPE.CONSTANT
					Return GlobalSettings.Language.Translate("TR_Constant")
				Case DATA_TYPE.DATA
					Return GlobalSettings.Language.Translate("TR_Data")
				Case DATA_TYPE.EXPRESSION
					Return GlobalSettings.Language.Translate("TR_Expression")
				Case Else
					Return ""
			End Select
		End Function
		''' <summary>
		''' Lets callers test the ID without triggering the exception thrown by the WellPumpID
		''' getter.
		''' </summary>
		Public Function IsValidID() As Boolean
			Return (_WellPumpID <> InvalidID)
		End Function
		''' <summary>
		''' The getter throws while the ID is InvalidID. Serializing reads this getter, so saving a
		''' well that has no ID fails. The setter does no check.
		''' </summary>
		Public Property WellPumpID As Integer
			Get
				If _WellPumpID = InvalidID Then
					Throw (New Exception("Invalid well index ID!"))
				Else
					Return _WellPumpID
				End If
			End Get
			Set(value As Integer)
				_WellPumpID = value
			End Set
		End Property
		Public Property ShowWellPump() As Boolean
			Get
				Return _ShowWellPump
			End Get
			Set(value As Boolean)
				_ShowWellPump = value
			End Set
		End Property

		Public Property LineKey() As Integer
			Get
				Return _lineKey
			End Get
			Set(ByVal value As Integer)
				_lineKey = value
			End Set
		End Property

		Public Property ScreenLineKey() As Integer
			Get
				Return _screenLineKey
			End Get
			Set(ByVal value As Integer)
				_screenLineKey = value
			End Set
		End Property

		Public Property WellPumpName As String
			Get
				Return _Name
			End Get
			Set(ByVal value As String)
				_Name = value
			End Set
		End Property

		Public Property WellSourceType As SOURCE_TYPE
			Get
				Return _source_type
			End Get
			Set(ByVal value As SOURCE_TYPE)
				_source_type = value
			End Set
		End Property
		Public Property WellSVHeatSourceType As SVHEAT_SOURCE_TYPE
			Get
				Return _SVHeat_source_type
			End Get
			Set(ByVal value As SVHEAT_SOURCE_TYPE)
				_SVHeat_source_type = value
			End Set
		End Property
		Public Property WellSVAirSourceType As SVAIR_SOURCE_TYPE
			Get
				Return _SVAir_source_type
			End Get
			Set(ByVal value As SVAIR_SOURCE_TYPE)
				_SVAir_source_type = value
			End Set
		End Property
		Public Property WellSVChemSourceType As SVCHEM_SOURCE_TYPE
			Get
				Return _SVChem_source_type
			End Get
			Set(ByVal value As SVCHEM_SOURCE_TYPE)
				_SVChem_source_type = value
			End Set
		End Property

		Public Property WellSVFluxDataType As DATA_TYPE
			Get
				Return _SVFluxData_type
			End Get
			Set(ByVal value As DATA_TYPE)
				_SVFluxData_type = value
			End Set
		End Property
		Public Property WellSVHeatDataType As DATA_TYPE
			Get
				Return _SVHeatData_type
			End Get
			Set(ByVal value As DATA_TYPE)
				_SVHeatData_type = value
			End Set
		End Property
		Public Property WellSVAirFlowDataType As DATA_TYPE
			Get
				Return _SVAirFlowData_type
			End Get
			Set(ByVal value As DATA_TYPE)
				_SVAirFlowData_type = value
			End Set
		End Property
		Public Property WellChemFluxDataType As DATA_TYPE
			Get
				Return _ChemFluxData_type
			End Get
			Set(ByVal value As DATA_TYPE)
				_ChemFluxData_type = value
			End Set
		End Property
		Public Property WellSVFluxHeadType As DATA_TYPE
			Get
				Return _SVFluxHead_type
			End Get
			Set(ByVal value As DATA_TYPE)
				_SVFluxHead_type = value
			End Set
		End Property
		Public Property WellSVHeatTeType As DATA_TYPE
			Get
				Return _SVHeatTe_type
			End Get
			Set(ByVal value As DATA_TYPE)
				_SVHeatTe_type = value
			End Set
		End Property
		Public Property WellSVAirFlowUaType As DATA_TYPE
			Get
				Return _SVAirFlowUa_type
			End Get
			Set(ByVal value As DATA_TYPE)
				_SVAirFlowUa_type = value
			End Set
		End Property
		Public Property WellChemFluxCType As DATA_TYPE
			Get
				Return _ChemFluxC_type
			End Get
			Set(ByVal value As DATA_TYPE)
				_ChemFluxC_type = value
			End Set
		End Property

		Public Property SVFluxRateValue As Single
			Get
				Return _SVFluxRateValue
			End Get
			Set(value As Single)
				_SVFluxRateValue = value
			End Set
		End Property
		Public Property SVHeatRateValue As Single
			Get
				Return _SVHeatRateValue
			End Get
			Set(value As Single)
				_SVHeatRateValue = value
			End Set
		End Property
		Public Property SVAirFlowRateValue As Single
			Get
				Return _SVAirFlowRateValue
			End Get
			Set(value As Single)
				_SVAirFlowRateValue = value
			End Set
		End Property
		Public Property ChemFluxRateValue As Single
			Get
				Return _ChemFluxRateValue
			End Get
			Set(value As Single)
				_ChemFluxRateValue = value
			End Set
		End Property
		Public Property SVFluxHeadValue As Single
			Get
				Return _SVFluxHeadValue
			End Get
			Set(value As Single)
				_SVFluxHeadValue = value
			End Set
		End Property
		Public Property SVHeatTeValue As Single
			Get
				Return _SVHeatTeValue
			End Get
			Set(value As Single)
				_SVHeatTeValue = value
			End Set
		End Property
		Public Property SVAirFlowUaValue As Single
			Get
				Return _SVAirFlowUaValue
			End Get
			Set(value As Single)
				_SVAirFlowUaValue = value
			End Set
		End Property
		Public Property ChemFluxCValue As Single
			Get
				Return _ChemFluxCValue
			End Get
			Set(value As Single)
				_ChemFluxCValue = value
			End Set
		End Property

		Public Property SVFluxRateExpression As String
			Get
				Return _SVFluxRateExpression
			End Get
			Set(value As String)
				_SVFluxRateExpression = value
			End Set
		End Property
		Public Property SVHeatRateExpression As String
			Get
				Return _SVHeatRateExpression
			End Get
			Set(value As String)
				_SVHeatRateExpression = value
			End Set
		End Property
		Public Property SVAirFlowRateExpression As String
			Get
				Return _SVAirFlowRateExpression
			End Get
			Set(value As String)
				_SVAirFlowRateExpression = value
			End Set
		End Property
		Public Property ChemFluxRateExpression As String
			Get
				Return _ChemFluxRateExpression
			End Get
			Set(value As String)
				_ChemFluxRateExpression = value
			End Set
		End Property
		Public Property SVFluxHeadExpression As String
			Get
				Return _SVFluxHeadExpression
			End Get
			Set(value As String)
				_SVFluxHeadExpression = value
			End Set
		End Property
		Public Property SVHeatTeExpression As String
			Get
				Return _SVHeatTeExpression
			End Get
			Set(value As String)
				_SVHeatTeExpression = value
			End Set
		End Property
		Public Property SVAirFlowUaExpression As String
			Get
				Return _SVAirFlowUaExpression
			End Get
			Set(value As String)
				_SVAirFlowUaExpression = value
			End Set
		End Property
		Public Property ChemFluxCExpression As String
			Get
				Return _ChemFluxCExpression
			End Get
			Set(value As String)
				_ChemFluxCExpression = value
			End Set
		End Property
		Public Property ThermosyphonIndex As Integer
			Get
				Return _thermosyphonIndex
			End Get
			Set(value As Integer)
				_thermosyphonIndex = value
			End Set
		End Property


		Public Property Diameter As Double
			Get
				Return _Diameter
			End Get
			Set(ByVal value As Double)
				_Diameter = value
			End Set
		End Property

		Public Property X As Double
			Get
				Return _X
			End Get
			Set(ByVal value As Double)
				_X = value
			End Set
		End Property


		Public Property Y As Double
			Get
				Return _Y
			End Get
			Set(ByVal value As Double)
				_Y = value
			End Set
		End Property

		Public Property Z As Double
			Get
				Return _Z
			End Get
			Set(ByVal value As Double)
				_Z = value
			End Set
		End Property

		Public Property Ready As Boolean
			Get
				Return _ready
			End Get
			Set(ByVal value As Boolean)
				_ready = value
			End Set
		End Property

		Public Property Depth As Double
			Get
				Return _Depth
			End Get
			Set(ByVal value As Double)
				_Depth = value
			End Set
		End Property
		Public Property Length As Double
			Get
				Return _Length
			End Get
			Set(ByVal value As Double)
				_Length = value
			End Set
		End Property
		Public Property LineMeshSpacing As Double
			Get
				Return _LineMeshSpacing
			End Get
			Set(ByVal value As Double)
				_LineMeshSpacing = value
			End Set
		End Property
		''' <summary>
		''' Stored in XML as GrowFactor. The getter returns Nothing when the factor is not positive,
		''' so the element is left out on save. On load, empty or non-positive text becomes 0; for
		''' example, "1.5" is stored as 1.5 and "-2" as 0.
		''' </summary>
		<XmlElement(ElementName:="GrowFactor")> _
		Public Property GrowFactorFromSVM() As String
			Get
				If IsGrowFactorValid() Then
					Return _GrowFactor.ToString()
				Else
					Return Nothing
				End If
			End Get
			Set(ByVal value As String)
				If (value = "" OrElse value <= 0) Then
					_GrowFactor = 0
				Else
					_GrowFactor = value
				End If
			End Set
		End Property

		''' <summary>
		''' True only for a positive factor, which is the same test the getter uses to decide
		''' whether to write the element.
		''' </summary>
		Function IsGrowFactorValid() As Boolean
			Return _GrowFactor > 0
		End Function


		''' <summary>
		''' The model-source constructor sets this to 0.5. IsMeshGrowthCoefficientValid accepts only
		''' values above 0.
		''' </summary>
		Public Property MeshGrowthCoefficient As Double
			Get
				Return _MeshGrowthCoefficient
			End Get
			Set(ByVal value As Double)
				_MeshGrowthCoefficient = value
			End Set
		End Property

		Function IsMeshGrowthCoefficientValid() As Boolean
			Return _MeshGrowthCoefficient > 0
		End Function


		Public Property W As Double
			Get
				Return _W
			End Get
			Set(ByVal value As Double)
				_W = value
			End Set
		End Property


		''' <summary>
		''' Chooses which branch of CalcDepth derives the screen geometry.
		''' </summary>
		Public Property InputType As WELL_INPUT_TYPE
			Get
				Return _InputType
			End Get
			Set(ByVal value As WELL_INPUT_TYPE)
				_InputType = value
			End Set
		End Property


		Public Property Elevation As Double
			Get
				Return _Elevation
			End Get
			Set(ByVal value As Double)
				_Elevation = value
			End Set
		End Property
		Public Property SurfaceBegin As Integer
			Get
				Return _SurfaceBegin
			End Get
			Set(ByVal value As Integer)
				_SurfaceBegin = value
			End Set
		End Property
		''' <summary>
		''' The XML element takes this lower-case property name, so renaming it would change the
		''' stored form.
		''' </summary>
		Public Property surfaceend As Integer
			Get
				Return _SurfaceEnd
			End Get
			Set(ByVal value As Integer)
				_SurfaceEnd = value
			End Set
		End Property

		Public Property MinHeadConstraint As Double
			Get
				Return _MinHeadConstraint
			End Get
			Set(ByVal value As Double)
				_MinHeadConstraint = value
			End Set
		End Property

#Region "Bentley"
		''' <summary>
		''' Derived by CalcDepth and not serialized.
		''' </summary>
		<XmlIgnore()> Public Property BottomElevation As Double
			Get
				Return _BottomElevation
			End Get
			Set(ByVal value As Double)
				_BottomElevation = value
			End Set
		End Property
		<XmlIgnore()> Public Property TopElevation As Double
			Get
				Return _TopElevation
			End Get
			Set(ByVal value As Double)
				_TopElevation = value
			End Set
		End Property

		''' <summary>
		''' Selection state for the view only. It is never saved.
		''' </summary>
		<XmlIgnore()>
		Public Property Selected() As Boolean
			Get
				Return _isSelected
			End Get
			Set(ByVal value As Boolean)
				_isSelected = value
			End Set
		End Property

#End Region

		''' <summary>
		''' Each count property returns 0 for a table that is Nothing. IsCurrentWellValid relies on
		''' this to avoid touching a missing array.
		''' </summary>
		<XmlIgnore()>
		Public ReadOnly Property SVFluxRateCount() As Integer
			Get
				If (IsNothing(SVFluxRateData)) Then
					Return 0
				Else
					Return SVFluxRateData.Length
				End If
			End Get
		End Property
		<XmlIgnore()>
		Public ReadOnly Property ChemFluxRateCount() As Integer
			Get
				If (IsNothing(ChemFluxRateData)) Then
					Return 0
				Else
					Return ChemFluxRateData.Length
				End If
			End Get
		End Property
		<XmlIgnore()>
		Public ReadOnly Property SVHeatRateCount() As Integer
			Get
				If (IsNothing(SVHeatRateData)) Then
					Return 0
				Else
					Return SVHeatRateData.Length
				End If
			End Get
		End Property
		<XmlIgnore()>
		Public ReadOnly Property SVAirFlowRateCount() As Integer
			Get
				If (IsNothing(SVAirFlowRateData)) Then
					Return 0
				Else
					Return SVAirFlowRateData.Length
				End If
			End Get
		End Property
		<XmlIgnore()>
		Public ReadOnly Property SVFluxHeadCount() As Integer
			Get
				If (IsNothing(SVFluxHeadData)) Then
					Return 0
				Else
					Return SVFluxHeadData.Length
				End If
			End Get
		End Property
		<XmlIgnore()>
		Public ReadOnly Property ChemFluxCCount() As Integer
			Get
				If (IsNothing(ChemFluxCData)) Then
					Return 0
				Else
					Return ChemFluxCData.Length
				End If
			End Get
		End Property
		<XmlIgnore()>
		Public ReadOnly Property SVHeatTeCount() As Integer
			Get
				If (IsNothing(SVHeatTeData)) Then
					Return 0
				Else
					Return SVHeatTeData.Length
				End If
			End Get
		End Property
		<XmlIgnore()>
		Public ReadOnly Property SVAirFlowUaCount() As Integer
			Get
				If (IsNothing(SVAirFlowUaData)) Then
					Return 0
				Else
					Return SVAirFlowUaData.Length
				End If
			End Get
		End Property

#End Region
		''' <summary>
		''' In 3D the top is Z - Depth + Length, snapped to a grid layer elevation when one lies
		''' within 0.001, so mesh points can fall on that layer. For example, Z=100, Depth=20 and
		''' Length=5 give 85; a layer at 85.0004 would be returned instead. 2D uses Y and does no
		''' snapping.
		''' </summary>
		Public Function GetElevationAtTopScreen(svDataSource As SYMENIAFrontEndModelSource) As Double
			Dim topE As Double
			If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
				Dim zs() As GeneralDEF.GRID_Z = svDataSource.GetElevationsForOnePoint(Me.X, Me.Y)
				Dim pumpTop As Double = Me.Z - Me.Depth + Me.Length
				For i = 0 To zs.Length - 1
					If Math.Abs(zs(i).Z - pumpTop) < 0.001 Then
						Return zs(i).Z
					End If
				Next
				topE = pumpTop
			Else
				topE = Me.Y - Me.Depth + Me.Length
			End If
			Return topE
		End Function
		''' <summary>
		''' Same rule as the top without Length: Z - Depth in 3D (100 - 20 = 80 in the example
		''' above), or Y - Depth in 2D.
		''' </summary>
		Public Function GetElevationAtBottomScreen(svDataSource As SYMENIAFrontEndModelSource) As Double
			Dim btmE As Double
			If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
				Dim zs() As GeneralDEF.GRID_Z = svDataSource.GetElevationsForOnePoint(Me.X, Me.Y)
				Dim pumpBtm As Double = Me.Z - Me.Depth
				For i = 0 To zs.Length - 1
					If Math.Abs(zs(i).Z - pumpBtm) < 0.001 Then
						Return zs(i).Z
					End If
				Next
				btmE = pumpBtm
			Else
				btmE = Me.Y - Me.Depth
			End If
			Return btmE
		End Function
		''' <summary>
		''' Places points from the screen bottom upward every LineMeshSpacing, for floor((top -
		''' bottom) / spacing) + 1 points, then adds the top. With bottom 80, top 85 and spacing 3
		''' this gives 80, 83 and then 85. With spacing 1 the last sampled point is already 85, so
		''' the top replaces it instead of being added again.
		''' </summary>
		Public Function GeneratePointsForScreenMesh(svDataSource As SYMENIAFrontEndModelSource) As Polygon3d
			Dim Points As New Polygon3d
			For iMax As Integer = 0 To Math.Floor((GetElevationAtTopScreen(svDataSource) - GetElevationAtBottomScreen(svDataSource)) / Me.LineMeshSpacing)
				Dim currentPoint As New Vector3d
				currentPoint.X = X
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
					currentPoint.Y = Y
					currentPoint.Z = GetElevationAtBottomScreen(svDataSource) + Me.LineMeshSpacing * iMax
				Else
					currentPoint.Y = GetElevationAtBottomScreen(svDataSource) + Me.LineMeshSpacing * iMax
				End If
				Points.Add(currentPoint)
			Next
			Dim topV As New Vector3d
			topV.X = X
			If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
				topV.Y = Y
				topV.Z = GetElevationAtTopScreen(svDataSource)
				' Replacing a last point that is within the model's coordinate tolerance of the
				' top avoids a near-zero segment at the top of the screen.
				If (Math.Abs(topV.Z - Points(Points.Count - 1).Z) < svDataSource.GlobalModelSettings.GeoProMeshSettings.coordTorelance) Then
					Points(Points.Count - 1) = topV
				Else
					Points.Add(topV)
				End If
			Else
				topV.Y = CSng(GetElevationAtTopScreen(svDataSource))
				If (Math.Abs(topV.Y - Points(Points.Count - 1).Y) < svDataSource.GlobalModelSettings.GeoProMeshSettings.coordTorelance) Then
					Points(Points.Count - 1) = topV
				Else
					Points.Add(topV)
				End If
			End If
			' Rebuilds the polygon without repeated points, as judged by Vector3d equality.
			Points = New Polygon3d(Points.Distinct())
			Return Points
		End Function
		''' <summary>
		''' Does nothing when the source is Nothing. X is first clamped between the two bounds
		''' GetEdge returns for the domain. In 3D, Y is then clamped between the bounds found at
		''' that X, and Z is set to the top-surface elevation at (X, Y). In 2D, Y is set to the
		''' upper edge at X. Run this before CalcDepth, which reads Z or Y as the ground.
		''' </summary>
		Public Sub CalcCood(svDataSource As SYMENIAFrontEndModelSource)
			Dim zTop, zBtm As Double
			If Not svDataSource Is Nothing Then
				If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
					SYMENIAUtilities.Geometry.GetEdge(svDataSource, True, True, False, zTop)
					SYMENIAUtilities.Geometry.GetEdge(svDataSource, True, False, False, zBtm)
					If Me.X > zTop Then Me.X = zTop
					If Me.X < zBtm Then Me.X = zBtm
					Dim yTop, yBtm As Double
					SYMENIAUtilities.Geometry.GetEdge(Me.X, svDataSource, True, True, True, yTop)
					SYMENIAUtilities.Geometry.GetEdge(Me.X, svDataSource, True, False, True, yBtm)
					If Me.Y > yTop Then Me.Y = yTop
					If Me.Y < yBtm Then Me.Y = yBtm
					Dim aZ As Double = svDataSource.CompositeTopSurface.GetInterpolatedElevation(Me.X, Me.Y, False)
					If Double.IsNaN(aZ) Then
						' When the composite top surface gives NaN at this point, the fallback is
						' the last entry of SurfaceInfoList. This code treats that entry as the
						' top, and index 0 as the base.
						aZ = svDataSource.GetElevationForOnePointAtOneSurface(svDataSource.SurfaceInfoList.Count - 1, Me.X, Me.Y, 0, False).Z
					End If
					If aZ <> Me.Z Then Me.Z = aZ
					Me.TopElevation = Me.Z
				Else
					SYMENIAUtilities.Geometry.GetEdge(svDataSource, True, True, False, zTop)
					SYMENIAUtilities.Geometry.GetEdge(svDataSource, True, False, False, zBtm)
					If Me.X > zTop Then Me.X = zTop
					If Me.X < zBtm Then Me.X = zBtm
					Dim yTop As Double
					SYMENIAUtilities.Geometry.GetEdge(Me.X, svDataSource, True, True, True, yTop)
					Dim aY As Double = yTop
					' The new Y is narrowed to Single before it is stored.
					If aY <> Me.Y Then Me.Y = CSng(aY)
					Me.TopElevation = Me.Y
				End If

			End If
		End Sub
		''' <summary>
		''' BY_DEPTH limits Depth to the column thickness, sets the bottom, then shrinks Length to
		''' fit. For example, ground 100 and base 60 give a thickness of 40; a Depth of 50 becomes
		''' 40, the bottom becomes 60, and a Length of 45 becomes 40.
		''' </summary>
		Public Sub CalcDepth(svDataSource As SYMENIAFrontEndModelSource)
			If Not svDataSource Is Nothing Then
				Dim topV, btmV As Double
				SYMENIAUtilities.Geometry.GetEdge(Me.X, svDataSource, True, True, True, topV)
				SYMENIAUtilities.Geometry.GetEdge(Me.X, svDataSource, True, False, True, btmV)
				Dim aZ As Double
				If (Me.InputType = WELL_INPUT_TYPE.BY_DEPTH) Then
					If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
						aZ = svDataSource.CompositeTopSurface.GetInterpolatedElevation(Me.X, Me.Y, False)
						If Double.IsNaN(aZ) Then
							aZ = svDataSource.GetElevationForOnePointAtOneSurface(svDataSource.SurfaceInfoList.Count - 1, Me.X, Me.Y, 0, False).Z
						End If
						aZ = aZ - svDataSource.GetElevationForOnePointAtOneSurface(0, Me.X, Me.Y, 0, False).Z
					Else
						' In 2D the thickness is the difference between the upper and lower edges
						' at X.
						aZ = topV - btmV
					End If
					If Me.Depth > aZ Then Me.Depth = aZ
					If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
						Me.BottomElevation = Me.Z - Me.Depth
					Else
						Me.BottomElevation = Me.Y - Me.Depth
					End If

					If Me.Depth < Me.Length Then
						Me.Length = Me.Depth
					End If
				ElseIf (Me.InputType = WELL_INPUT_TYPE.BY_ELEVATION) Then

					' An Elevation above the ground or below the base surface is reset to the
					' base. With Z=100, base 60 and Elevation 120, Elevation becomes 60 and the
					' screen is 40 long.
					If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
						aZ = svDataSource.CompositeTopSurface.GetInterpolatedElevation(Me.X, Me.Y, False)
						If Double.IsNaN(aZ) Then
							aZ = svDataSource.GetElevationForOnePointAtOneSurface(svDataSource.SurfaceInfoList.Count - 1, Me.X, Me.Y, 0, False).Z
						End If
						If Me.Elevation > aZ OrElse Me.Elevation < svDataSource.GetElevationForOnePointAtOneSurface(0, Me.X, Me.Y, 0, False).Z Then
							Me.Elevation = svDataSource.GetElevationForOnePointAtOneSurface(0, Me.X, Me.Y, 0, False).Z
						End If
						aZ = Me.Z - Me.Elevation
					Else
						If Me.Elevation > topV OrElse Me.Elevation < btmV Then
							Me.Elevation = btmV
						End If
						aZ = Me.Y - Me.Elevation
					End If
					' The screen then spans from Elevation up to the head, so Length and Depth
					' come out equal.
					Me.Length = aZ
					Me.Depth = aZ
					Me.BottomElevation = Me.Elevation

				ElseIf (Me.InputType = WELL_INPUT_TYPE.BY_SURFACE) Then
					' Acts only in 3D and only when surfaceend is a lower index than SurfaceBegin.
					' For example, SurfaceBegin 3 at 90 and surfaceend 1 at 70 give
					' BottomElevation 70 and Length 20. Depth is not changed here, and in 2D
					' nothing happens.
					If svDataSource.SystemType = GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION Then
						If Me.surfaceend < Me.SurfaceBegin Then
							Me.BottomElevation = svDataSource.GetElevationForOnePointAtOneSurface(surfaceend, Me.X, Me.Y, 0, False).Z
							Me.Length = svDataSource.GetElevationForOnePointAtOneSurface(SurfaceBegin, Me.X, Me.Y, 0, False).Z - Me.BottomElevation
						End If

					End If

				End If

			End If
		End Sub

		''' <summary>
		''' For the given software, checks the selected source of that analysis. Input counts as
		''' usable when its type is not DATA or its table has at least two rows; a DATA rate with
		''' one row returns False. REVIEW_BY_PRESSURE, and any software not listed, return True. A
		''' source value that no case matches falls through to False.
		''' </summary>
		Public Function IsCurrentWellValid(ByVal softwareID As GlobalSettings.SYMENIA_SOFTWARE) As Boolean
			Select Case softwareID
				Case GlobalSettings.SYMENIA_SOFTWARE.SVFLUX
					Select Case _source_type
						Case SOURCE_TYPE.USER_RATE
							If _SVFluxData_type <> DATA_TYPE.DATA OrElse SVFluxRateCount > 1 Then
								Return True
							End If
						Case SOURCE_TYPE.REVIEW_BY_PRESSURE

							Return True
						Case SOURCE_TYPE.Head_BOUNDARY_CONDITION
							If _SVFluxHead_type <> DATA_TYPE.DATA OrElse SVFluxHeadCount > 1 Then
								Return True
							End If

					End Select

				Case GlobalSettings.SYMENIA_SOFTWARE.SVHEAT
					Select Case _SVHeat_source_type
						Case SVHEAT_SOURCE_TYPE.USER_RATE
							If _SVHeatData_type <> DATA_TYPE.DATA OrElse SVHeatRateCount > 1 Then
								Return True
							End If
						Case SVHEAT_SOURCE_TYPE.THERMOSYPHON
							If _thermosyphonIndex > -1 Then
								Return True
							End If
						Case SVHEAT_SOURCE_TYPE.TEMPERATURE_BOUNDARY_CONDITION
							If _SVHeatTe_type <> DATA_TYPE.DATA OrElse SVHeatTeCount > 1 Then
								Return True
							End If
					End Select
				Case GlobalSettings.SYMENIA_SOFTWARE.SVAIRFLOW
					Select Case _SVAir_source_type
						Case SVAIR_SOURCE_TYPE.USER_RATE
							If _SVAirFlowData_type <> DATA_TYPE.DATA OrElse SVAirFlowRateCount > 1 Then
								Return True
							End If
						Case SVAIR_SOURCE_TYPE.AIRPRESSURE_BOUNDARY_CONDITION
							If _SVAirFlowUa_type <> DATA_TYPE.DATA OrElse SVAirFlowUaCount > 1 Then
								Return True
							End If
					End Select

				Case GlobalSettings.SYMENIA_SOFTWARE.CHEMFLUX
					Select Case _SVChem_source_type

						Case SVCHEM_SOURCE_TYPE.USER_RATE
							If _ChemFluxData_type <> DATA_TYPE.DATA OrElse ChemFluxRateCount > 1 Then
								Return True
							End If
						Case SVCHEM_SOURCE_TYPE.CONCENTRATION_BOUNDARY_CONDITION
							If _ChemFluxC_type <> DATA_TYPE.DATA OrElse ChemFluxCCount > 1 Then
								Return True
							End If
					End Select
				Case Else
					Return True
			End Select
			Return False
		End Function


		''' <summary>
		''' Write-only: the getter returns Nothing, so nothing is saved. A numeric value read on
		''' load is copied into all four rate values. Text that fails ValidateNumber changes
		''' nothing.
		''' </summary>
		Public Property RateValue() As String
			Get
				Return Nothing
			End Get
			Set(ByVal value As String)
				If Validator.ValidateNumber(value) Then
					Me.SVFluxRateValue = CSng(value)
					Me.ChemFluxRateValue = CSng(value)
					Me.SVHeatRateValue = CSng(value)
					Me.SVAirFlowRateValue = CSng(value)
				End If
			End Set
		End Property

		''' <summary>
		''' Sets only the four rate data types; the head, temperature, air-pressure and
		''' concentration types are untouched. There is no range check, so "3" is stored as an enum
		''' value that GetDataTypeTitle maps to an empty string.
		''' </summary>
		Public Property DataType() As String
			Get
				Return Nothing
			End Get
			Set(ByVal value As String)
				If Validator.ValidateNumber(value) Then
					Me.WellSVFluxDataType = CInt(value)
					Me.WellChemFluxDataType = CInt(value)
					Me.WellSVHeatDataType = CInt(value)
					Me.WellSVAirFlowDataType = CInt(value)
				End If
			End Set
		End Property
		''' <summary>
		''' Assigns one array to all four rate tables. Arrays are references, so an element changed
		''' through one table shows in the others until one of them is replaced.
		''' </summary>
		<XmlArray("RateData"), XmlArrayItem("RateDatum")>
		Public Property RateData() As WP_Rate_Time()
			Get
				Return Nothing
			End Get
			Set(ByVal value As WP_Rate_Time())
				SVFluxRateData = value
				ChemFluxRateData = value
				SVHeatRateData = value
				SVAirFlowRateData = value
			End Set
		End Property

		''' <summary>
		''' Text other than "0", "1" or "2" leaves the current source type unchanged.
		''' </summary>
		Public Property SourceType() As String
			Get
				Return Nothing
			End Get
			Set(ByVal value As String)
				If value = "0" Then
					_source_type = SOURCE_TYPE.USER_RATE
				ElseIf value = "1" Then
					_source_type = SOURCE_TYPE.REVIEW_BY_PRESSURE
				ElseIf value = "2" Then
					_source_type = SOURCE_TYPE.Head_BOUNDARY_CONDITION
				End If
			End Set
		End Property
		Public Property SVHeatSourceType() As String
			Get
				Return Nothing
			End Get
			Set(ByVal value As String)
				If value = "0" Then
					_SVHeat_source_type = SVHEAT_SOURCE_TYPE.USER_RATE
				ElseIf value = "1" Then
					_SVHeat_source_type = SVHEAT_SOURCE_TYPE.THERMOSYPHON
				ElseIf value = "2" Then
					_SVHeat_source_type = SVHEAT_SOURCE_TYPE.TEMPERATURE_BOUNDARY_CONDITION
				End If
			End Set
		End Property
		''' <summary>
		''' Only "0" and "2" are accepted, matching the enum's gap at 1.
		''' </summary>
		Public Property SVAirSourceType() As String
			Get
				Return Nothing
			End Get
			Set(ByVal value As String)
				If value = "0" Then
					_SVAir_source_type = SVAIR_SOURCE_TYPE.USER_RATE
				ElseIf value = "2" Then
					_SVAir_source_type = SVAIR_SOURCE_TYPE.AIRPRESSURE_BOUNDARY_CONDITION
				End If
			End Set
		End Property
		Public Property SVChemSourceType() As String
			Get
				Return Nothing
			End Get
			Set(ByVal value As String)
				If value = "0" Then
					_SVChem_source_type = SVCHEM_SOURCE_TYPE.USER_RATE
				ElseIf value = "2" Then
					_SVChem_source_type = SVCHEM_SOURCE_TYPE.CONCENTRATION_BOUNDARY_CONDITION
				End If
			End Set
		End Property
		''' <summary>
		''' This and the setters that follow each map "0", "1" and "2" onto one DATA_TYPE field. Any
		''' other text is ignored, and every getter returns Nothing so these properties are not
		''' written on save.
		''' </summary>
		Public Property SVFluxDataType() As String
			Get
				Return Nothing
			End Get
			Set(ByVal value As String)
				If value = "0" Then
					_SVFluxData_type = DATA_TYPE.CONSTANT
				ElseIf value = "1" Then
					_SVFluxData_type = DATA_TYPE.DATA
				ElseIf value = "2" Then
					_SVFluxData_type = DATA_TYPE.EXPRESSION
				End If
			End Set
		End Property
		Public Property SVFluxHeadType() As String
			Get
				Return Nothing
			End Get
			Set(ByVal value As String)
				If value = "0" Then
					_SVFluxHead_type = DATA_TYPE.CONSTANT
				ElseIf value = "1" Then
					_SVFluxHead_type = DATA_TYPE.DATA
				ElseIf value = "2" Then
					_SVFluxHead_type = DATA_TYPE.EXPRESSION
				End If
			End Set
		End Property
		Public Property SVHeatDataType() As String
			Get
				Return Nothing
			End Get
			Set(ByVal value As String)
				If value = "0" Then
					_SVHeatData_type = DATA_TYPE.CONSTANT
				ElseIf value = "1" Then
					_SVHeatData_type = DATA_TYPE.DATA
				ElseIf value = "2" Then
					_SVHeatData_type = DATA_TYPE.EXPRESSION
				End If
			End Set
		End Property
		Public Property SVHeatTeType() As String
			Get
				Return Nothing
			End Get
			Set(ByVal value As String)
				If value = "0" Then
					_SVHeatTe_type = DATA_TYPE.CONSTANT
				ElseIf value = "1" Then
					_SVHeatTe_type = DATA_TYPE.DATA
				ElseIf value = "2" Then
					_SVHeatTe_type = DATA_TYPE.EXPRESSION
				End If
			End Set
		End Property
		Public Property SVAirFlowDataType() As String
			Get
				Return Nothing
			End Get
			Set(ByVal value As String)
				If value = "0" Then
					_SVAirFlowData_type = DATA_TYPE.CONSTANT
				ElseIf value = "1" Then
					_SVAirFlowData_type = DATA_TYPE.DATA
				ElseIf value = "2" Then
					_SVAirFlowData_type = DATA_TYPE.EXPRESSION
				End If
			End Set
		End Property
		Public Property SVAirFlowUaType() As String
			Get
				Return Nothing
			End Get
			Set(ByVal value As String)
				If value = "0" Then
					_SVAirFlowUa_type = DATA_TYPE.CONSTANT
				ElseIf value = "1" Then
					_SVAirFlowUa_type = DATA_TYPE.DATA
				ElseIf value = "2" Then
					_SVAirFlowUa_type = DATA_TYPE.EXPRESSION
				End If
			End Set
		End Property
		Public Property ChemFluxDataType() As String
			Get
				Return Nothing
			End Get
			Set(ByVal value As String)
				If value = "0" Then
					_ChemFluxData_type = DATA_TYPE.CONSTANT
				ElseIf value = "1" Then
					_ChemFluxData_type = DATA_TYPE.DATA
				ElseIf value = "2" Then
					_ChemFluxData_type = DATA_TYPE.EXPRESSION
				End If
			End Set
		End Property
		Public Property ChemFluxCType() As String
			Get
				Return Nothing
			End Get
			Set(ByVal value As String)
				If value = "0" Then
					_ChemFluxC_type = DATA_TYPE.CONSTANT
				ElseIf value = "1" Then
					_ChemFluxC_type = DATA_TYPE.DATA
				ElseIf value = "2" Then
					_ChemFluxC_type = DATA_TYPE.EXPRESSION
				End If
			End Set
		End Property

		''' <summary>
		''' Symbol size is 1% of the smaller bounding-box extent; a 500 by 200 box gives 2.
		''' </summary>
		Public Function XSymbolFactor(ByVal svDataSource As SYMENIADataSource) As Single
			Return Math.Min(svDataSource.BoundingBox.DeltaX, svDataSource.BoundingBox.DeltaY) / 100
		End Function

		''' <summary>
		''' Same 1% rule with a lower limit: an extent-based 2 with a min_factor of 5 returns 5. The
		''' result is narrowed to Single.
		''' </summary>
		Public Function XSymbolFactor(ByVal svDataSource As SYMENIAFrontEndModelSource, ByVal min_factor As Double) As Single
			Dim f As Double
			f = Math.Min(svDataSource.BoundingBox.DeltaX, svDataSource.BoundingBox.DeltaY) / 100
			If f < min_factor Then Return min_factor
			Return f
		End Function

		''' <summary>
		''' One row of a time table. Rate also holds head, temperature, air-pressure and
		''' concentration values, since every table uses this structure.
		''' </summary>
		<Serializable()>
		Public Structure WP_Rate_Time
			Public Time As Single
			Public Rate As Single
		End Structure

		''' <summary>
		''' Builds a Well entity from this pump, visible according to ShowWellPump and turned on in
		''' six display views. Whole-object selection is the only selection mode enabled.
		''' </summary>
		Public Function ToEntity(key As Integer, name As String) As Well
			Dim EntityWell As Well = New Well(key, name, Me)
			EntityWell.Visible = Me.ShowWellPump
			EntityWell.PerSceneVisibility = New Dictionary(Of SYMENIADataSource.DisplayView, Boolean)() From {{SYMENIADataSource.DisplayView.PlanView, True}, {SYMENIADataSource.DisplayView.XYZView, True}, {SYMENIADataSource.DisplayView.XZSlice, True}, {SYMENIADataSource.DisplayView.YZSlice, True}, {SYMENIADataSource.DisplayView.SDSlice, True}, {SYMENIADataSource.DisplayView.XYZFlyby, True}}
			EntityWell.SelectionModeEnabled(GeneralDEF.SelectionMode.EntireObject) = True
			EntityWell.SelectionModeEnabled(GeneralDEF.SelectionMode.LineSegments) = False
			EntityWell.SelectionModeEnabled(GeneralDEF.SelectionMode.Points) = False
			EntityWell.SelectionModeEnabled(GeneralDEF.SelectionMode.ObjectCells) = False

			Return EntityWell
		End Function
	End Class
End Namespace
