' Holds the data for a 3D slip mass built from vertical columns, along with each column's base
' geometry and soil lookup. Setting AlfaX or AlfaY on a oneColumn refreshes its cached base
' trigonometry. From those values the column derives base direction cosines and a unit vector (f1,
' f2, f3) along its base. The column finds its base soil from wedges, specified surfaces, material
' meshes or region layers, tried in that order. SlidingMass3D owns the active columns, the method,
' status and factor-of-safety results, and keeps tan_alpha_prime in step with its alpha_prime
' angle, which is held in degrees. Between method runs, clearPreviousMethodRunData zeros each
' column's N and taoN and each row entry's ac.
Imports System.Xml.Serialization
Imports SYMENIA.CalroTec
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Extensions
Imports SYMENIA.SVSFEModels.EvneRa.Common
Imports SYMENIA.SVSFEModels.Materials

Imports SYMENIA.SVSFEModels.EvneRa.Common.Constant
Imports SYMENIA.SVSFEModels.EvneRa.Common.UniaxialDef
Imports SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF

Namespace SVSFEModels.EvneRa.S3D.Model
	''' <summary>
	''' One column of the slip mass at grid cell (ix, iy). The Double fields hold per-column load,
	''' force and pore-pressure terms. Only fields without XmlIgnore are written to XML.
	''' </summary>
	<Serializable()> _
	Public Class oneColumn
		Implements ICloneable
		Public ix As Integer
		Public iy As Integer
		<XmlArrayItem("float")> _
		Public Zs() As Double
		Public baseZ As Double
		Public ALM_Zone As Byte
		''' <summary>
		''' Written only through AlfaX, so the Tan/Sin/Cos caches stay in step. AlfaX is a public
		''' read/write property, so XML deserialization goes through its setter and rebuilds the
		''' XmlIgnore caches.
		''' </summary>
		Private _alfaX As Double
		<XmlIgnore()> _
		Public Tan_AlfaX As Double
		<XmlIgnore()> _
		Public Sin_AlfaX As Double
		<XmlIgnore()> _
		Public Cos_AlfaX As Double
		Private _alfaY As Double

		<XmlIgnore()> _
		Public Tan_AlfaY As Double
		<XmlIgnore()> _
		Public Sin_AlfaY As Double
		<XmlIgnore()> _
		Public Cos_AlfaY As Double

		''' <summary>
		''' The z component of the base direction cosines. The x and y components are derived from
		''' it on demand, not stored.
		''' </summary>
		Public COS_GamaZ As Double

		Public malfa As Double

		<XmlIgnore()> _
		Public mbelta As Double

		<XmlIgnore()> _
		Public taoN As Double
		Public regionIndex As Integer
		Public baseSoilSurfaceIndex As Integer
		''' <summary>
		''' Starts at -2, but ResetToDefaults sets -1. FindAndSetBaseSoil overwrites it only when it
		''' finds a soil.
		''' </summary>
		Public baseSoilIndex As Integer = -2

		Public AnisotropyAngle As Single = Single.NaN

		<XmlIgnore()> _
		Public region As OneRegion = Nothing
		<XmlIgnore()> _
		Public baseSoil As OneSoil = Nothing

		Public Weight, Height, BaseArea, weightTimesKh, weightWithoutWater As Double
		Public TruncatedByWater As Boolean = False
		Public TruncatedPWP As Double

		Public isRotational As Boolean = True
		Public Dx, Dy, Dz, e, R, f, N, S, Sm As Double
		Public El, Er, Xl, Xr, Hl, Hr As Double
		Public Ef, Eb, Xf, Xb, Hf, Hb As Double
		<XmlIgnore()> _
		Public Ef1, Eb1, Xf1, Xb1, Hf1, Hb1 As Double
		<XmlIgnore()> _
		Public Ef2, Eb2, Xf2, Xb2, Hf2, Hb2 As Double

		Public BaseWedgeIndex As Integer = -1
		Public BaseSpecifiedSurfaceIndex As Integer = -1
		'bedding plane supported
		Public BaseBeddingIndex As Integer = -1
		Public BeddingAngle As Single = Single.NaN

		<XmlIgnore()>
		Public StressOnBase As Slope_DEF.StressOnBase

		Public ShearStength As MaterialStrength.Shear_Strength = New MaterialStrength.Shear_Strength()

		Public u, Air, Suction, WaterPressureforRu, WaterPressuretforBBar, sForceH, sForceV, sForceH_y, sForceHforOrdinary As Double
		<XmlIgnore()>
		Public RienFOSDependent As Boolean
		<XmlIgnore()>
		Public sTopM, sTopMy, sBotM, sBotMy As Double
		<XmlIgnore()>
		Public sTopF, sTopFy, sBotF, sBotFy As Double
		Public forceSin, forceCos, forceCos_y As Double
		<XmlIgnore()>
		Public Vertical_Load_For_ExcessPWP_LineLoad, Vertical_Load_For_ExcessPWP_DistLoad As Double
		<XmlIgnore()>
		Public forceCosforOrdinary As Double
		<XmlIgnore()>
		Public Sarma_Parameters As MaterialStrength.Sarma_Parameter
		Public blnBasecomposite As Boolean = False
		Public TopBottomZ_in_baseLayer As Double
		<XmlIgnore()>
		Public DrawDown As Slope_DEF.RAPID_DRAWDOWN
		Public SELECTED As Boolean = False

		Public LiquefactionInfo As Slope_DEF.LIQUEFACTION_STRENGTH
		<XmlIgnore()>
		Public effVerticalStress As Double

		Public Alpha_i As Double
		<XmlIgnore()>
		Public f1, f2, f3 As Double

		Public DistanceToGround As Single = Single.NaN
		Public DisturbanceFactor As Single = Single.NaN
		Public BlastZoneIndex As Integer = -1

		''' <summary>
		''' g1, g2 and g3 return the base direction cosines in x, y, z order.
		''' </summary>
		Public Function g1() As Double
			Return COS_GamaX()
		End Function
		Public Function g2() As Double
			Return COS_GamaY()
		End Function
		Public Function g3() As Double
			Return COS_GamaZ
		End Function


		''' <summary>
		''' Radians, since the value goes straight into Math.Tan/Sin/Cos. Setting 0 gives Tan 0, Sin
		''' 0 and Cos 1.
		''' </summary>
		Property AlfaX() As Double
			Get
				Return _alfaX
			End Get
			Set(ByVal value As Double)
				Tan_AlfaX = Math.Tan(value)
				Sin_AlfaX = Math.Sin(value)
				Cos_AlfaX = Math.Cos(value)
				_alfaX = value
			End Set
		End Property
		Property AlfaY() As Double
			Get
				Return _alfaY
			End Get
			Set(ByVal value As Double)
				Tan_AlfaY = Math.Tan(value)
				Sin_AlfaY = Math.Sin(value)
				Cos_AlfaY = Math.Cos(value)
				_alfaY = value
			End Set
		End Property

		Public Sub New()
		End Sub

		''' <summary>
		''' Clears only a single method run's results (N and taoN). Geometry and loads are kept.
		''' </summary>
		Public Sub clearData()
			N = 0
			taoN = 0
		End Sub

		''' <summary>
		''' Copying is delegated to the shared CloneObject helper, and the result is cast back to
		''' oneColumn.
		''' </summary>
		Public Function Clone() As Object Implements System.ICloneable.Clone
			Clone = CType(SYMENIAUtilities.Miscelllaneous.CloneObject(Me), oneColumn)
		End Function

		''' <summary>
		''' Returns the column to a blank state for reuse. Angles are set through the properties, so
		''' the trig caches reset too. StressOnBase and Sarma_Parameters get fresh instances, while
		''' ShearStength is reset in place. SELECTED, BlastZoneIndex, LiquefactionInfo, f1 to f3,
		''' effVerticalStress and the Ef1/Ef2 side sets keep their values.
		''' </summary>
		Public Sub ResetToDefaults()
			ix = 0
			iy = 0
			Zs = Nothing
			baseZ = 0

			AlfaX = 0.0
			AlfaY = 0.0
			COS_GamaZ = 0.0
			Alpha_i = 0.0
			malfa = 0.0
			mbelta = 0.0
			taoN = 0.0
			regionIndex = 0
			baseSoilSurfaceIndex = 0
			baseSoilIndex = -1
			AnisotropyAngle = Single.NaN
			region = Nothing
			baseSoil = Nothing
			Weight = 0
			Height = 0
			BaseArea = 0.0
			weightTimesKh = 0.0
			weightWithoutWater = 0.0
			TruncatedByWater = False
			TruncatedPWP = 0.0
			isRotational = True

			Dx = 0.0
			Dy = 0.0
			Dz = 0.0
			e = 0.0
			R = 0.0
			f = 0.0
			N = 0.0
			S = 0.0
			Sm = 0.0
			El = 0.0
			Er = 0.0
			Xl = 0.0
			Xr = 0.0
			Hl = 0.0
			Hr = 0.0
			Ef = 0.0
			Eb = 0.0
			Xf = 0.0
			Xb = 0.0
			Hf = 0.0
			Hb = 0.0
			BaseWedgeIndex = -1
			BaseSpecifiedSurfaceIndex = -1
			BaseBeddingIndex = -1
			BeddingAngle = Single.NaN

			StressOnBase = New Slope_DEF.StressOnBase

			ShearStength.ResetToDefaults()

			u = 0.0
			Air = 0.0
			Suction = 0.0
			WaterPressureforRu = 0.0
			WaterPressuretforBBar = 0.0
			sForceH = 0
			sForceV = 0
			sForceH_y = 0.0
			sForceHforOrdinary = 0.0
			RienFOSDependent = False
			sTopM = 0
			sBotM = 0
			sTopMy = 0.0
			sBotMy = 0.0
			sTopF = 0
			sBotF = 0
			sTopFy = 0.0
			sBotFy = 0.0

			forceSin = 0
			forceCos = 0
			forceCos_y = 0
			Vertical_Load_For_ExcessPWP_DistLoad = 0
			Vertical_Load_For_ExcessPWP_LineLoad = 0
			forceCosforOrdinary = 0

			Sarma_Parameters = New MaterialStrength.Sarma_Parameter
			blnBasecomposite = False

			TopBottomZ_in_baseLayer = 0
			DrawDown = Nothing

			Alpha_i = 0
			DistanceToGround = Single.NaN
			DisturbanceFactor = Single.NaN
		End Sub

		''' <summary>
		''' The ground is the last surface in Zs, which has one entry per SurfaceInfoList item.
		''' </summary>
		Public Function GroundZ(ByVal svFEDataSource As SYMENIAFrontEndModelSource) As Double
			Return Zs(svFEDataSource.SurfaceInfoList.Count - 1)
		End Function


		''' <summary>
		''' cosγx = cosγz·tanαx, so a base with αx = 0 gives 0.
		''' </summary>
		Public Function COS_GamaX() As Double
			Return COS_GamaZ * Tan_AlfaX
		End Function
		Public Function COS_GamaY() As Double
			Return COS_GamaZ * Tan_AlfaY
		End Function

		''' <summary>
		''' Computes the unit vector (f1, f2, f3) along the base in the sliding direction.
		''' alpha_prime is compared in degrees, while tan_alpha_prime must already be its tangent.
		''' slidingDirection is not read.
		''' </summary>
		Public Sub UpdateColumnUnitVectors(ByVal alpha_prime As Double, ByVal tan_alpha_prime As Double, ByVal slidingDirection As Constant.SLOPE_DIRECTION)
			' alpha_prime 0 means sliding along x, giving the x-edge vector of the base: (cos αx,
			' 0, sin αx).
			If alpha_prime = 0 Then
				f1 = Me.Cos_AlfaX
				f2 = 0
				f3 = Me.Sin_AlfaX
				Exit Sub
			End If

			' c is the angle between the base's x-edge and y-edge vectors, whose dot product is
			' sin αx·sin αy. For a flat base (αx = αy = 0): c = 90°, sinC = 1 and cosC = 0.
			Dim c As Double = Math.Acos(Me.Sin_AlfaX * Me.Sin_AlfaY)

			Dim sinC As Double = Math.Sin(c)

			If alpha_prime = 0 Then
				Me.Alpha_i = 0.0
			ElseIf alpha_prime = 90 Then
				' Alpha_i is the angle within the base, measured from the x edge toward the
				' sliding direction. For a flat base: Alpha_i = atan(1 / (1/tan α')) = α' when α'
				' is below 90°.
				Me.Alpha_i = Math.Atan(sinC / (Math.Cos(c) + Cos_AlfaY / (tan_alpha_prime * Cos_AlfaX)))
			ElseIf alpha_prime = 180 Then
				Me.Alpha_i = Math.Atan(sinC / (Math.Cos(c) + Cos_AlfaY / (tan_alpha_prime * Cos_AlfaX)))
			Else
				Me.Alpha_i = Math.Atan(sinC / (Math.Cos(c) + Cos_AlfaY / (tan_alpha_prime * Cos_AlfaX)))
			End If

			' The x-edge vector (cos αx, 0, sin αx) is weighted by sin(c − Alpha_i)/sinC and the
			' y-edge vector (0, cos αy, sin αy) by sin(Alpha_i)/sinC. For a flat base this gives
			' (cos α', sin α', 0). Alpha_i = 0 reproduces the alpha_prime = 0 result, and Alpha_i
			' = c gives the y edge.
			Dim f4 As Double = Math.Sin(c - Me.Alpha_i)
			Dim s3 As Double = Math.Sin(Me.Alpha_i)

			f1 = (f4 * Cos_AlfaX) / sinC
			f2 = (s3 * Cos_AlfaY) / sinC
			f3 = (f4 * Sin_AlfaX + s3 * Sin_AlfaY) / sinC
		End Sub

		''' <summary>
		''' Resolves the base soil and stores it in baseSoil and baseSoilIndex. It tries the base
		''' wedge's or specified surface's discontinuity soil (index above 0) first. Next comes the
		''' enabled material mesh containing (x, y, baseZ), then the region's layer soil at
		''' baseSoilSurfaceIndex. It returns Nothing for a negative surface index or a composite
		''' base, and baseSoil is cleared first in every case.
		''' </summary>
		Public Function FindAndSetBaseSoil(ByVal dataSrc As SYMENIAFrontEndModelSource, ByVal x As Double, ByVal y As Double, Optional ByVal rotated As Boolean = False) As OneSoil
			Me.baseSoil = Nothing

			If Me.baseSoilSurfaceIndex < 0 Then Return Nothing
			Dim slp As Model.Slope3D = dataSrc.slpSlope3D

			If Me.blnBasecomposite = False Then
				' A base wedge takes precedence over a specified surface. A soil index of 0 or
				' less on either falls through to the mesh lookup.
				If Me.BaseWedgeIndex >= 0 Then
					Dim bwedge As Slope_DEF.Wedge = slp.Specified_WedgeList(Me.BaseWedgeIndex)
					If bwedge.Discontinuity_Soil_Index > 0 Then
						Me.baseSoil = dataSrc.SoilByKey(bwedge.Discontinuity_Soil_Index)
					End If
				ElseIf Me.BaseSpecifiedSurfaceIndex >= 0 AndAlso Me.BaseSpecifiedSurfaceIndex < slp.Specified_GeneralSurfaceList.Count Then
					Dim bspecSurface As OneSurface = slp.Specified_GeneralSurfaceList(Me.BaseSpecifiedSurfaceIndex)
					If bspecSurface.Discontinuity_Soil_Index > 0 Then
						Me.baseSoil = dataSrc.SoilByKey(bspecSurface.Discontinuity_Soil_Index)
					End If
				End If

				If Me.baseSoil Is Nothing Then
					Dim materialMeshes As SYMENIAEntities.EntityCollection = dataSrc.MaterialMeshes
					Dim currentPosition As Vector2d = Nothing
					If materialMeshes.Count > 0 Then
						currentPosition = New Vector2d(x, y)
						Dim slopeSettings As AnalysisSettings = dataSrc.GlobalModelSettings.SlopeAnalysisSettings
						' When rotated is set, x and y arrive in the rotated frame. They are
						' turned back by the negative model angle about the rotation origin before
						' the meshes are tested.
						If rotated AndAlso slopeSettings.RotationEnabled Then
							currentPosition.Rotate(slopeSettings.RotationOrigin, -dataSrc.slpSlope3D.RotationAngle)
						End If
						' Searched from the last mesh down, so a later mesh wins where meshes
						' overlap. The loop stops at the first containing mesh even if its soil
						' key yields no soil, which leaves the region fallback to apply.
						For k = materialMeshes.Count - 1 To 0 Step -1
							Dim strongMatBase As SYMENIAEntities.MaterialMesh = materialMeshes(k)
							If strongMatBase.Enabled Then
								If strongMatBase.PointInside(currentPosition.X, currentPosition.Y, Me.baseZ) Then ' This may be modified for overhangs
									Me.baseSoil = dataSrc.SoilByKey(strongMatBase.SoilKey)
									If Me.baseSoil IsNot Nothing AndAlso Me.baseSoil.MaterialStrengthIndex = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
										Dim verticalIntersections As List(Of Double) = strongMatBase.FindVerticalIntersections(currentPosition.X, currentPosition.Y)
										' For depth-dependent undrained strength, records this
										' mesh's first vertical crossing at or above baseZ.
										Me.TopBottomZ_in_baseLayer = verticalIntersections.First(Function(z) z >= Me.baseZ)
									End If
									Exit For
								End If
							End If
						Next
					End If

					' The region fallback indexes the region's layer soils by
					' baseSoilSurfaceIndex.
					If Me.baseSoil Is Nothing Then
						Dim colRegion As OneRegion = dataSrc.RegionInfoList(Me.regionIndex)
						Me.baseSoil = dataSrc.SoilByKey(colRegion.RegionLayerSoilIndex(Me.baseSoilSurfaceIndex))
						If Me.baseSoil.MaterialStrengthIndex = MATERIAL_STRENGTH_INDEX.Depth_Dependent_UndrainedStrength Then
							If materialMeshes.Count > 0 Then
								' Each enabled mesh can lower TopBottomZ_in_baseLayer to its first
								' crossing between baseZ and the current value, which carries over
								' from earlier calls. Example: baseZ 10, stored value 25 and
								' crossings {12, 18} give 12.
								For k = materialMeshes.Count - 1 To 0 Step -1
									Dim strongMatBase As SYMENIAEntities.MaterialMesh = materialMeshes(k)
									If strongMatBase.Enabled Then
										Dim verticalIntersections As List(Of Double) = strongMatBase.FindVerticalIntersections(currentPosition.X, currentPosition.Y)
										For Each z In verticalIntersections
											If z >= Me.baseZ AndAlso z <= Me.TopBottomZ_in_baseLayer Then
												Me.TopBottomZ_in_baseLayer = z
												Exit For
											End If
										Next
									End If
								Next
							End If
						End If
					End If
				End If
			End If
			' If no soil is found, baseSoilIndex keeps its previous value.
			If Me.baseSoil IsNot Nothing Then Me.baseSoilIndex = Me.baseSoil.SoilIndex
			Return Me.baseSoil
		End Function
	End Class

	''' <summary>
	''' A candidate 3D slip mass, holding its generating shape (Ellipzoid, WedgeList), its columns,
	''' solve status and factor-of-safety results. ActiveColumns is serialized, while RowColumnIndex
	''' and ColumnYIndex are XmlIgnore working indexes.
	''' </summary>
	<Serializable()>
	Public Class SlidingMass3D
		<XmlElement("M")> _
		Public methodIndex As SYMENIA.SVSFEModels.EvneRa.Common.Constant.METHOD_INDEX
		Public Ellipzoid As Slope_DEF.Ellipsoid
		Public WedgeList As List(Of Slope_DEF.Wedge)
		Public OptimizedBase As SpatialImage
		Public ActiveColumns As List(Of oneColumn) = New List(Of oneColumn)
		<XmlIgnore()> _
		Public RowColumnIndex As List(Of Slope_DEF.Column_Indexes) = New List(Of Slope_DEF.Column_Indexes)

		<XmlIgnore()> _
		Public ColumnYIndex() As List(Of Integer)
		<Serializable()>
		Enum SolveStatus
			Good
			Invalid
			NoCols
			Duplicate
			Disabled
			MinDepth
			MinVolume
			MinColumns
			MultiEntries
			Aside
			OutOfBounds
			CenterLow
			ThroughBot
			BadEntryExit
			EntryBelowExit
			PartialAug
			TooBig
			Malpha
			OverIters
			NoConverge
			NoFos
		End Enum
		''' <summary>
		''' A new mass starts as Good.
		''' </summary>
		Public Status As SolveStatus = SolveStatus.Good
		''' <summary>
		''' Results are written under short XML element names (M, MF, A, C, TF).
		''' </summary>
		<XmlElement("MF")> _
		Public MFFoS As Slope_DEF.MF_FoS
		<XmlElement("MF_Lowest")> _
		Public MFFoS_Lowest_Liquefaction As Slope_DEF.MF_FoS

		<XmlElement("A")> _
		Public AxisPoint As SIMPLE_3D_POINT_D
		<XmlElement("C")> _
		Public Centroid As SIMPLE_2D_POINT_D

		<XmlIgnore()> _
		Public shearStrengthTemp As MaterialStrength.Shear_Strength = New MaterialStrength.Shear_Strength

		''' <summary>
		''' Starts at Double.MinValue, below any real depth.
		''' </summary>
		Public maxDepth As Double = Double.MinValue
		Public Volume As Single
		Public alphaX As Double = Math.PI
		Public alphaY As Double = 0
		Private _Initial_LamdaX As Double
		Private _count As Integer
		<XmlIgnore()>
		Public VerticalSideShearMoment, VerticalSideShearMoment_y, VerticalSideShearForce As Double
		<XmlIgnore()>
		Public totalExternalLoadMoment, totalExternalLoadHorizontalForce, totalExternalLoadMomentY, totalExternalLoadHorizontalForceY As Double
		<XmlElement("TF")> _
		Public TotalMassInfo As Slope_DEF.TOTAL_MASS_INFO
		<XmlIgnore> _
		Public Supports As List(Of Slope_DEF.SUPPORT_3D)

		Public blnRotational As Boolean = False
		Public blnSymmetrical As Boolean = False

		<XmlIgnore()>
		Public GridIndex As Slope_DEF.Grid_Index

		Public RotationAngle As Double = Double.NaN
		Public RotationOrigin As Vector2d = Nothing

		Public massIndex As Integer = -1
		Public subIndex As Integer = -1

		Public Enabled_WeakSurface As SlipEnabledFlags
		Public Enabled_Wedge As SlipEnabledFlags
		Public Enabled_Bedding As Integer = -1
		<XmlIgnore()> _
		Public xLeft, xRight As Double
		Private _slidingAngle As Double = Double.NaN
		Public Bishop_AlphaPrime As Double
		Private _alpha_prime As Double = Double.NaN
		<XmlIgnore()> _
		Public tan_alpha_prime As Double
		''' <summary>
		''' Held in degrees, and starts as NaN. The setter converts to radians for tan_alpha_prime,
		''' so 45 gives tan(π/4) = 1.
		''' </summary>
		Property alpha_prime() As Double
			Get
				Return _alpha_prime
			End Get
			Set(ByVal Value As Double)
				tan_alpha_prime = Math.Tan(Value / 180 * Math.PI)
				_alpha_prime = Value
			End Set
		End Property

		''' <summary>
		''' Falls back to RotationAngle while unset. The first read with a rotation caches that
		''' value, so later changes to RotationAngle no longer show here.
		''' </summary>
		Property SlidingAngle() As Double
			Get
				If _slidingAngle.IsNaN() AndAlso Not RotationAngle.IsNaN Then
					_slidingAngle = Me.RotationAngle
				End If
				Return Me._slidingAngle
			End Get
			Set(ByVal Value As Double)
				Me._slidingAngle = Value
			End Set
		End Property

		Public anglesList As List(Of Double)
		Public fosXList As List(Of Double)
		Public fosYList As List(Of Double)
		Public lamdaYList As List(Of Double)

		Public Sub New()
		End Sub
		''' <summary>
		''' Marks the FoS invalid and unsolved and drops all columns. RowColumnIndex is left as it
		''' is.
		''' </summary>
		Public Sub Clear()
			MFFoS.ValidFoS = False ' CLEAR FOS
			MFFoS.HaveSolution = False
			ActiveColumns.Clear()
		End Sub
		''' <summary>
		''' Prepares the same geometry for another method: columns are kept, while their N and taoN
		''' and each row entry's ac go to zero.
		''' </summary>
		Public Sub clearPreviousMethodRunData()
			For Each col As oneColumn In Me.ActiveColumns
				col.clearData()
			Next
			For Each colRowRdx As Column_Indexes In Me.RowColumnIndex
				colRowRdx.ac = 0.0
			Next
		End Sub

		''' <summary>
		''' Copies only identity, method, the ellipsoid (through its DeepCopy) and the enabled slip
		''' flags. Columns start empty, and results, wedges, status and angles take the constructor
		''' defaults.
		''' </summary>
		Public Function BasicClone() As SlidingMass3D
			Dim clonedMass As New SlidingMass3D

			clonedMass.massIndex = Me.massIndex
			clonedMass.subIndex = Me.subIndex
			clonedMass.methodIndex = Me.methodIndex

			clonedMass.Ellipzoid = CType(Me.Ellipzoid.DeepCopy(), Slope_DEF.Ellipsoid)

			'sliding surface
			clonedMass.Enabled_Bedding = Me.Enabled_Bedding
			clonedMass.Enabled_WeakSurface = Me.Enabled_WeakSurface
			clonedMass.Enabled_Wedge = Me.Enabled_Wedge

			Return clonedMass
		End Function

	End Class
End Namespace
