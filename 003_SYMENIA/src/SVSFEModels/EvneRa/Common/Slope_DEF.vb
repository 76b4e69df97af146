' Provides shared lookups for the reinforcement support types and their probabilistic parameters,
' together with the serializable data types that slope stability analysis records and reloads.
' Support_Probability_Included decides which parameters may vary for a support type.
' Support_Probability_Mean_Value then reads the current value of one of those parameters from the
' matching support sub-record. The data types cover batch and per-method factor-of-safety records,
' an axis point, back-analysis settings and results, liquefaction settings, stress data file
' state, a factor-of-safety grid over centre and radius nodes, slice supports and staged line
' loads. XmlSerializer cannot write some members directly, such as Color and three-dimensional
' arrays, so those members are marked XmlIgnore and saved through string properties that convert
' both ways.
Imports SYMENIA.CalroTec.Geometry

Imports SYMENIA.SVSFEModels.EvneRa.Common.Constant
Imports SYMENIA.SVSBEMesh

Imports System.Windows.Forms
Imports System.Drawing

Imports SYMENIA.SVSCAD.CADDEF

Imports System.Runtime.CompilerServices
Imports System.Collections.Generic
Imports System.Xml.Serialization

Namespace SVSFEModels.EvneRa.Common

    <Serializable()> Partial Public Class Slope_DEF

#Region "Sub/Function"

#Region "Region Document"


        ''' <summary>
        ''' Maps a zero-based support index to its display title. The same index also selects the
        ''' category in GetSupportPropertyCategory, so the two lists must keep the same order. For
        ''' example, index 3 gives "Grouted Tieback (with friction)" here and "Anchors" there. Any
        ''' index outside 0..7, including a negative one, returns an empty string rather than
        ''' raising an error.
        ''' </summary>
        Public Shared ReadOnly Property GetSupportPropertyTitle(ByVal supportPropertyIndex As Integer) As String
            Get

                Select Case supportPropertyIndex
                    Case 0 : Return "End Anchored"
                    Case 1 : Return "Geotextile"
                    Case 2 : Return "Grouted Tieback"
                    Case 3 : Return "Grouted Tieback (with friction)"
                    Case 4 : Return "Micro-Pile"
                    Case 5 : Return "Soil Nail"
                    Case 6 : Return "Soil Nail-Hong Kong Practice"
                    Case 7 : Return "User-Defined"
                    Case Else : Return ""
                End Select

            End Get
        End Property

        ''' <summary>
        ''' Groups the eight support indices into broader categories, and several titles share one
        ''' category: indices 2, 3, 5 and 6 all return "Anchors". An out-of-range index returns "",
        ''' so callers can treat an empty result as no category.
        ''' </summary>
        Public Shared ReadOnly Property GetSupportPropertyCategory(ByVal supportPropertyIndex As Integer) As String
            Get

                Select Case supportPropertyIndex

                    Case 0 : Return "Bolts"
                    Case 1 : Return "Geotextiles"
                    Case 2 : Return "Anchors"
                    Case 3 : Return "Anchors"
                    Case 4 : Return "Piles"
                    Case 5 : Return "Anchors"
                    Case 6 : Return "Anchors"
                    Case 7 : Return "User Defined"
                    Case Else : Return ""

                End Select

            End Get
        End Property

        ''' <summary>
        ''' Turns a probabilistic support parameter into its display label; Spacing is shown as
        ''' "Out-of-Plane Spacing". An enum value without a case returns "".
        ''' </summary>
        Public Shared Function Get_Support_Property_Name(theIndex As PROBABILITY_INDEX_SUPPORT) As String

            Select Case theIndex
                Case PROBABILITY_INDEX_SUPPORT.Anchor_Capacity : Return "Anchor Capacity"
                Case PROBABILITY_INDEX_SUPPORT.Spacing : Return "Out-of-Plane Spacing"
                Case PROBABILITY_INDEX_SUPPORT.Adhesion : Return "Adhesion"
                Case PROBABILITY_INDEX_SUPPORT.Friction_Angle : Return "Friction Angle"
                Case PROBABILITY_INDEX_SUPPORT.Strip_Coverage : Return "Strip Coverage"
                Case PROBABILITY_INDEX_SUPPORT.Tensile_Strength : Return "Tensile Strength"
                Case PROBABILITY_INDEX_SUPPORT.Bond_Strength : Return "Bond Strength"
                Case PROBABILITY_INDEX_SUPPORT.Bonded_Length : Return "Bonded Length"
                Case PROBABILITY_INDEX_SUPPORT.Plate_Capacity : Return "Plate Capacity"
                Case PROBABILITY_INDEX_SUPPORT.Tensile_Capacity : Return "Tensile Capacity"
                Case PROBABILITY_INDEX_SUPPORT.Grout_Diameter : Return "Grout Diameter"
                Case PROBABILITY_INDEX_SUPPORT.Pile_Shear_Strength : Return "Pile Shear Strength"
                Case PROBABILITY_INDEX_SUPPORT.Bond_Diameter : Return "Bond Diameter"
                Case Else : Return ""
            End Select

        End Function

        ''' <summary>
        ''' Decides whether a parameter may vary for a given support type. Spacing, and Strip
        ''' Coverage for geotextiles, count only in 2D, because each of those terms is ANDed with
        ''' Not bln3D. For example, END_ANCHORED with Spacing gives True when bln3D is False and
        ''' False when it is True, while Anchor_Capacity gives True in both cases.
        ''' </summary>
        Public Shared Function Support_Probability_Included(bln3D As Boolean, supportType As SUPPORT_TYPE, supportProbParameter As PROBABILITY_INDEX_SUPPORT) As Boolean

            Select Case supportType

                Case SUPPORT_TYPE.END_ANCHORED
                    If (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Anchor_Capacity OrElse
                        (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Spacing AndAlso Not bln3D)) _
                    Then Return True

                Case SUPPORT_TYPE.GEOTEXTILE
                    If (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Adhesion OrElse
                           supportProbParameter = PROBABILITY_INDEX_SUPPORT.Friction_Angle OrElse
                           (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Strip_Coverage AndAlso Not bln3D) OrElse
                           supportProbParameter = PROBABILITY_INDEX_SUPPORT.Tensile_Strength) _
                    Then Return True

                Case SUPPORT_TYPE.GROUTED_TIEBACK
                    If (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Bond_Strength OrElse
                        supportProbParameter = PROBABILITY_INDEX_SUPPORT.Bonded_Length OrElse
                     supportProbParameter = PROBABILITY_INDEX_SUPPORT.Plate_Capacity OrElse
                     supportProbParameter = PROBABILITY_INDEX_SUPPORT.Tensile_Capacity OrElse
                     (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Spacing AndAlso Not bln3D)) _
                    Then Return True

                Case SUPPORT_TYPE.GROUTED_TIEBACK_WITH_FRICTION
                    If ((supportProbParameter = PROBABILITY_INDEX_SUPPORT.Spacing AndAlso Not bln3D) OrElse
                      supportProbParameter = PROBABILITY_INDEX_SUPPORT.Adhesion OrElse
                      supportProbParameter = PROBABILITY_INDEX_SUPPORT.Bonded_Length OrElse
                      supportProbParameter = PROBABILITY_INDEX_SUPPORT.Friction_Angle OrElse
                      supportProbParameter = PROBABILITY_INDEX_SUPPORT.Grout_Diameter OrElse
                      supportProbParameter = PROBABILITY_INDEX_SUPPORT.Plate_Capacity OrElse
                      supportProbParameter = PROBABILITY_INDEX_SUPPORT.Tensile_Capacity) _
                    Then Return True

                Case SUPPORT_TYPE.MICRO_PILE
                    If (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Pile_Shear_Strength OrElse
                  (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Spacing AndAlso Not bln3D)) _
                 Then Return True

                Case SUPPORT_TYPE.SOIL_NAIL
                    If (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Bond_Strength OrElse
                 (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Spacing AndAlso Not bln3D) OrElse
                  (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Plate_Capacity OrElse
                    supportProbParameter = PROBABILITY_INDEX_SUPPORT.Tensile_Capacity)) _
                 Then Return True

                Case SUPPORT_TYPE.SOIL_NAIL_HONGKONG_PRACTICE
                    If ((supportProbParameter = PROBABILITY_INDEX_SUPPORT.Spacing AndAlso Not bln3D) OrElse
                 (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Tensile_Capacity OrElse supportProbParameter = PROBABILITY_INDEX_SUPPORT.Bond_Diameter)) _
                 Then Return True

            End Select

            ' Reached whenever the support type has no Case or its condition fails. Each Case has
            ' a Then Return True with no Else, so a failed test drops out of the Select and ends
            ' here.
            Return False

        End Function

        ''' <summary>
        ''' Reads the current, or mean, value of one probabilistic parameter from the sub-record
        ''' chosen by supportProperty.supportType, so only the active type's fields are ever read.
        ''' Spacing is returned whatever the dimension, because the 2D-only filter lives in
        ''' Support_Probability_Included. A pair that has no branch, such as Bond_Strength on a
        ''' micro-pile, reaches no Return, and the function then ends with Double's default of 0.
        ''' </summary>
        Public Shared Function Support_Probability_Mean_Value(supportProperty As SUPPORT_PROPERTIES, supportProbParameter As PROBABILITY_INDEX_SUPPORT) As Double

            With supportProperty

                Select Case .supportType

                    Case SUPPORT_TYPE.END_ANCHORED

                        If (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Anchor_Capacity) Then
                            Return .endAnchored.capacity
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Spacing) Then
                            Return .endAnchored.spacing
                        End If

                    Case SUPPORT_TYPE.GEOTEXTILE

                        If (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Adhesion) Then
                            Return .geotextile.adhesion
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Friction_Angle) Then
                            Return .geotextile.frictionAngle
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Strip_Coverage) Then
                            Return .geotextile.stripCoverage
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Tensile_Strength) Then
                            Return .geotextile.tensileStrength
                        End If

                    Case SUPPORT_TYPE.GROUTED_TIEBACK

                        If (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Bond_Strength) Then
                            Return .groutedTieback.bondStrength
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Bonded_Length) Then
                            ' Bonded length is held either as an absolute length or as a
                            ' percentage of the support length, and bondLengthOption decides which
                            ' field comes back. The returned number's unit therefore depends on
                            ' that option. Any other option value reaches no Return and the result
                            ' is 0.
                            If (.groutedTieback.bondLengthOption = BOND_LENGTH.LENGTH) Then
                                Return .groutedTieback.bondLength
                            ElseIf (.groutedTieback.bondLengthOption = BOND_LENGTH.PERCENT_OF_LENGTH) Then
                                Return .groutedTieback.percentOfLength
                            End If
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Plate_Capacity) Then
                            Return .groutedTieback.plateCapacity
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Tensile_Capacity) Then
                            Return .groutedTieback.tensileCapacity
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Spacing) Then
                            Return .groutedTieback.spacing
                        End If

                    Case SUPPORT_TYPE.GROUTED_TIEBACK_WITH_FRICTION

                        If (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Spacing) Then
                            Return .groutedTiebackWFriction.spacing
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Adhesion) Then
                            Return .groutedTiebackWFriction.adhesion
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Bonded_Length) Then
                            ' Makes the same choice between absolute length and percentage as the
                            ' plain grouted tieback, but reads from the with-friction sub-record.
                            If (.groutedTiebackWFriction.bondLengthOption = BOND_LENGTH.LENGTH) Then
                                Return .groutedTiebackWFriction.bondLength
                            ElseIf (.groutedTiebackWFriction.bondLengthOption = BOND_LENGTH.PERCENT_OF_LENGTH) Then
                                Return .groutedTiebackWFriction.percentOfLength
                            End If
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Friction_Angle) Then
                            Return .groutedTiebackWFriction.frictionAngle
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Grout_Diameter) Then
                            Return .groutedTiebackWFriction.groutDiameter
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Plate_Capacity) Then
                            Return .groutedTiebackWFriction.plateCapacity
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Tensile_Capacity) Then
                            Return .groutedTiebackWFriction.tensileCapacity
                        End If

                    Case SUPPORT_TYPE.MICRO_PILE

                        If (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Pile_Shear_Strength) Then
                            Return .microPile.pileShearStrength
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Spacing) Then
                            Return .microPile.spacing
                        End If

                    Case SUPPORT_TYPE.SOIL_NAIL

                        If (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Bond_Strength) Then
                            Return .soilNail.bondStrength
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Spacing) Then
                            Return .soilNail.spacing
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Plate_Capacity) Then
                            Return .soilNail.plateCapacity
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Tensile_Capacity) Then
                            Return .soilNail.tensileCapacity
                        End If

                    Case SUPPORT_TYPE.SOIL_NAIL_HONGKONG_PRACTICE

                        If (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Spacing) Then
                            Return .soilNail_HongKong.spacing
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Tensile_Capacity) Then
                            Return .soilNail_HongKong.tensileCapacity
                        ElseIf (supportProbParameter = PROBABILITY_INDEX_SUPPORT.Bond_Diameter) Then
                            Return .soilNail_HongKong.bondDiameter
                        End If

                End Select

            End With

        End Function

#End Region

#End Region

#Region "Type"

#Region "Analysis"

#Region "Region Document"

        ''' <summary>
        ''' Records a batch run, identified by project, model and reference name, with per-method
        ''' factor-of-safety lists. FOSAnalysisMethod is indexed first by method and then by
        ''' position within that method's list.
        ''' </summary>
        <System.Serializable()> Public Structure BATCH_FOS
            'for record purpose only
            'neglect undo-ability need.

            'when blnFoSSelcted system will use Referenced FoS to update EvneRa data 
            'otherwise, system will save the FoS in EvneRa but only update the FoS_Referenced to the */R


            Public ProjectID As String
            Public ModelID As String
            Public ReferenceName As String

            Public blnFoSSelected() As Boolean  'only one Mehtod can be selected should not give users ability to select multiple methods


            'should be made as much as smaller as possible
            'tempory 1 referenced; another FOS store static method;
            Public FOSAnalysisMethod As List(Of List(Of MF_FoS))

            '1st index=referenced; 2nd:EvneRa; Forth+;Last

            'from 1st to last should be 1st: referenced; 2nd:EvneRa
            <XmlArrayItem("r", type:=GetType(MF_FoS))> <XmlArray("FoS_Referenced")> _
            Public FoS_Referenced() As MF_FoS
            ''' <summary>
            ''' The setter copies value(i) into slot 0 of FOSAnalysisMethod(i) for every i below
            ''' TotalMethodNumber. FOSAnalysisMethod must therefore already hold at least
            ''' TotalMethodNumber inner lists, each with an element 0. The incoming array must have
            ''' at least that many entries, or an index exception is thrown part-way through the
            ''' copy.
            ''' </summary>
            <XmlArrayItem("p", type:=GetType(MF_FoS))> <XmlArray("FoS_EvneRa")> _
            Public Property FoS_EvneRa() As MF_FoS()
                Get

                End Get
                Set(ByVal value As MF_FoS())

                    For i As Integer = 0 To TotalMethodNumber - 1
                        FOSAnalysisMethod(i)(0) = value(i)
                    Next

                End Set

            End Property

        End Structure

        ''' <summary>
        ''' Holds one result's force value (ffos) and moment value (mfos), with validity and
        ''' liquefaction flags and seismic yield terms. Get_FoS returns the number for a given
        ''' method, and the two string functions format it for display.
        ''' </summary>
        <System.Serializable()> Public Structure MF_FoS
            'Real name not so meaningful, but I do understand what i want
            'static b-j case

            'To my understanding of the situation, this is what Monte Carlo FoS structure is about.
            'We need to update this code / structure, as Slope/W has changed their Monte Carlo operations.


            Dim ValidFoS As Boolean
            Dim HaveSolution As Boolean
            Dim blnLiquefiable As Boolean
            Dim blnLiquefied As Boolean


            ''' <summary>
            ''' ffos is what Get_FoS and Get_FoS_Force use; mfos is what Get_FoS and get_FoS_Moment
            ''' use.
            ''' </summary>
            Dim ffos As Double
            Dim mfos As Double

            Dim Lamda As Double

            'deprectaed: not so good idea
            Dim LamdaList As List(Of Double)
            Dim ffosList As List(Of Double)
            Dim mfosList As List(Of Double)

            'for single direction horizontal earthquake, when using seismic yield coefficient, 
            'kh --> ky = FoS_SlopeStick / FoS * kh       
            'FoS should * ky
            Dim Ky As Double        'in stage2 we will later define it as a list for different viewing method
            Dim LamdaY As Double
            'for Two direction horizontal earthquake, when using seismic yield coefficient, 
            'kh --> ky = FoS_SlopeStick / FoS * kh       
            'FoS should * ky
            Dim LamdaXY As Double           'Hatipoglu and Catbas 2016 uses Monte Carlo Simulation method based on the criterion
            'only two parameters is unkown in their Eq 16: the lamma and the direction of earthquake
            'they are independent variable
            'and here we define that the new yield coeffient is only decided by the lamdaXY


            Public Function Get_FoS(ByVal MethodIndex As METHOD_INDEX) As Double

                ' Methods in the first list return ffos and methods in the second list return
                ' mfos. Sarma_NV is grouped with the force list, while Sarma is grouped with the
                ' moment list. Any other method value reaches no Return, so the result is 0.
                Select Case MethodIndex

                    Case METHOD_INDEX.Janbu, METHOD_INDEX.JanbuGen, METHOD_INDEX.CorpsEngOne, METHOD_INDEX.CorpsEngTwo,
                         METHOD_INDEX.LK, METHOD_INDEX.Kulhawy, METHOD_INDEX.SAFE, METHOD_INDEX.Sarma_NV
                        Return ffos

                    Case METHOD_INDEX.Ordinay, METHOD_INDEX.Bishop, METHOD_INDEX.Spencer, METHOD_INDEX.MP, METHOD_INDEX.GLE, METHOD_INDEX.Sarma
                        Return mfos

                End Select

            End Function

            ''' <summary>
            ''' Builds display text for mfos: blank when mfos is below calculate_error, otherwise
            ''' three decimals, so an mfos of 1.23456 gives "1.235". Only the moment methods receive
            ''' that text; the force-only methods and Sarma_NV always get "". An unlisted method
            ''' index opens a modal message box before returning "", so calling it in a loop with
            ''' such an index shows one dialog per call.
            ''' </summary>
            Public Function get_FoS_Moment(ByVal MethodIndex As Integer) As String

                Dim theString As String
                Dim theString2 As String

                theString = ""

                If mfos < calculate_error AndAlso mfos < Single.MaxValue Then theString2 = theString Else theString2 = String.Format("{0:F3}", mfos)

                Select Case MethodIndex

                    Case METHOD_INDEX.Janbu, METHOD_INDEX.JanbuGen, METHOD_INDEX.CorpsEngOne, METHOD_INDEX.CorpsEngTwo,
                         METHOD_INDEX.LK, METHOD_INDEX.Kulhawy, METHOD_INDEX.SAFE
                        Return theString

                    Case METHOD_INDEX.Ordinay, METHOD_INDEX.Bishop, METHOD_INDEX.Spencer, METHOD_INDEX.MP, METHOD_INDEX.GLE, METHOD_INDEX.Sarma
                        Return theString2

                    Case METHOD_INDEX.Sarma_NV
                        Return theString

                    Case Else
                        MessageBox.Show("No method specified, please check analysis settings!", "Get FoS /slpUtilities", MessageBoxButtons.OK)
                        Return theString

                End Select

            End Function

            ''' <summary>
            ''' Formats ffos the same way and returns it for every listed method except Ordinay and
            ''' Bishop, which get "". As a result, Spencer, MP, GLE and Sarma show both a force and
            ''' a moment string, while Get_FoS returns only mfos for them. CType turns the integer
            ''' into METHOD_INDEX, and an integer with no case goes to Case Else with its message
            ''' box.
            ''' </summary>
            Public Function Get_FoS_Force(ByVal MethodIndex As Integer) As String

                Dim theString As String
                Dim theString2 As String

                theString = ""

                If ffos < calculate_error AndAlso ffos < Single.MaxValue Then theString2 = theString Else theString2 = String.Format("{0:F3}", ffos)

                Select Case CType(MethodIndex, METHOD_INDEX)

                    Case METHOD_INDEX.Janbu, METHOD_INDEX.JanbuGen, METHOD_INDEX.CorpsEngOne, METHOD_INDEX.CorpsEngTwo,
                         METHOD_INDEX.LK, METHOD_INDEX.Kulhawy, METHOD_INDEX.SAFE, METHOD_INDEX.Sarma_NV,
                         METHOD_INDEX.Spencer, METHOD_INDEX.MP, METHOD_INDEX.GLE, METHOD_INDEX.Sarma
                        Return theString2

                    Case METHOD_INDEX.Ordinay, METHOD_INDEX.Bishop
                        Return theString
                    Case Else
                        MessageBox.Show("No method specified, please check analysis settings!", "Get FoS /slpUtilities", MessageBoxButtons.OK)
                        Return theString

                End Select

            End Function

#End Region

        End Structure

#End Region

#Region "LocalRupturePlane"

        ''' <summary>
        ''' The X, Y and Z coordinates start at Double.MaxValue, which marks the point as not yet
        ''' placed, and blnUseAxisPoint is off by default. Color cannot be written by XmlSerializer
        ''' directly, so AxisPointColor is ignored and saved instead as the string element "C".
        ''' </summary>
        <System.Serializable(), XmlRoot("Axis_Point")> Public Class AXIS_POINT
            Public blnUseAxisPoint As Boolean = False
            Public ShowAxisPoint As Boolean = True
            Public X As Double = Double.MaxValue
            Public Y As Double = Double.MaxValue
            Public Z As Double = Double.MaxValue
            Public AxisPoint_Size As Integer = 2
            <XmlIgnore()> Public AxisPointColor As Color = Color.Red
            ''' <summary>
            ''' The getter and setter rely on SVSXMLHelper's SerializeColor and DeserializeColor
            ''' being inverses of each other; if they are not, a colour changes after a save and
            ''' reload.
            ''' </summary>
            <XmlElement("C")>
            Public Property XmlAxisPoint_Color() As String
                Get
                    Return SYMENIA.SYMENIAUtilities.SVSXMLHelper.SerializeColor(AxisPointColor)
                End Get
                Set(ByVal value As String)
                    AxisPointColor = SYMENIA.SYMENIAUtilities.SVSXMLHelper.DeserializeColor(value)
                End Set
            End Property
        End Class

#End Region

#Region "Back Calculation"

        ''' <summary>
        ''' Back-analysis input with a required FoS of 1.5 and a weight of 1 by default. actionPoint
        ''' starts as a new Vector3d rather than Nothing, so it can be read without a null check.
        ''' </summary>
        <System.Serializable()> Public Class BACK_ANALYSIS_SETTINGS
            Public blnEnable As Boolean
            Public actionPoint As New Vector3d
            Public FOS_Required As Double = 1.5
            Public weight As Integer = 1
            Public ShowLegend As Boolean = True
        End Class

        ''' <summary>
        ''' Stores active and passive forces and sliding-mass indices for the Bishop and Janbu
        ''' results, with the matching masses in backAnalysis2DMass. Those masses are marked
        ''' XmlIgnore, so after an XML load the four slots are Nothing even though the stored
        ''' indices and forces come back.
        ''' </summary>
        <System.Serializable()> Public Class BACK_ANALYSIS_FORMAT

            Public blnShow As Boolean = True
            Public force_Active_Bishop As Double
            Public force_Passive_Bishop As Double
            Public massIndex_Active_Bishop As Integer
            Public massIndex_Passive_Bishop As Integer

            Public force_Active_Janbu As Double
            Public force_Passive_Janbu As Double
            Public massIndex_Active_Janbu As Integer
            Public massIndex_Passive_Janbu As Integer

            Public blnPositive As Boolean = True
            Public blnShowSlipSurface As Boolean = True
            Public ShowLegend As Boolean = True

            '0:active bishop
            '1:Passive bishop;
            '2:Active Janbu
            '3:Passive Janbu
            <XmlIgnore()> Public backAnalysis2DMass(3) As SVSFEModels.EvneRa.S2D.Model.SlidingMass2D

            Public Sub New()
                Initialize()
            End Sub

            ''' <summary>
            ''' Resets the results to "nothing found": each mass index becomes -1 and each force
            ''' becomes Double.MinValue, so any real force compares greater. New calls this method,
            ''' and it can be called again before a rerun. It leaves the display flags and the
            ''' backAnalysis2DMass slots untouched.
            ''' </summary>
            Public Sub Initialize()

                massIndex_Active_Bishop = -1
                massIndex_Passive_Bishop = -1

                force_Active_Bishop = Double.MinValue
                force_Passive_Bishop = Double.MinValue

                massIndex_Active_Janbu = -1
                massIndex_Passive_Janbu = -1
                force_Active_Janbu = Double.MinValue
                force_Passive_Janbu = Double.MinValue

            End Sub

        End Class

#End Region

#Region "Liquefaction"

        ''' <summary>
        ''' Per-region liquefaction input: a contractive-soil flag, two strength ratios and Mw. The
        ''' flag defaults to False and the numbers default to 0.
        ''' </summary>
        <System.Serializable()> Public Class REGION_LIQUEFACTION_SETTINGS
            Public blnContainContractiveSoil As Boolean = False   '0:sand, 1: Clay; default =0;

            Public YieldStrengthRatio, LiquefiedStrengthRato As Double

            Public Mw As Double
        End Class

#End Region

#End Region

#Region "Solid And Tetrahedron"

        ''' <summary>
        ''' Describes a loaded stress data file: its variable names, its list of states, the state
        ''' being stepped through, and water table geometry for 2D segments and 3D isosurfaces.
        ''' Every variable index field starts at -1, so code can test whether a variable has been
        ''' located yet.
        ''' </summary>
        <System.Serializable()>
        Public Class DATFILESTRUCTURE

            Public LastModified As Date = New Date(1971, 1, 1, 1, 1, 1)
            Public arrVariableNames() As String

            <XmlArrayItem("One_State", type:=GetType(OneState)), XmlArray("States_Info_List")>
            Public AllStatesList As List(Of OneState)

            'for step-by-step
            Public indexState As Integer

            Public stressDataFileSource As STRESS_FILE_SOURCE = STRESS_FILE_SOURCE.SVSOLID

            'for analysis purpose: easy to find which shear plane is we are currently looking at to perform local trip plane analysis
            Public indexSx As Integer = -1       'const to slope. X is the real X in most of the time 
            Public indexSy As Integer = -1
            Public indexSxy As Integer = -1
            Public indexSz As Integer = -1       'for viewing 3d object purpose only rarely used purpose
            Public indexSxz As Integer = -1       'const to slope
            Public indexSyz As Integer = -1       'for viewing 3d object purpose only rarely used purpose
            Public indexUw As Integer = -1        'positive pore water pressure
            Public indexUa As Integer = -1
            Public indexH As Integer = -1         'transient matrix head
            Public indexHp As Integer = -1        'transient pore water pressure head
            Public indexTe As Integer = -1        'transient temperature
            Public indexC As Integer = -1

            <XmlArray("WT_List"), XmlArrayItem("WT", type:=GetType(ArrayList))> Public WTLineSegmentList As List(Of List(Of Double))
            <XmlArray("WT_List_3D"), XmlArrayItem("WT_3D", type:=GetType(ArrayList))> Public WTIsosurfacePoints As List(Of List(Of Vec3))

            ''' <summary>
            ''' Counts the states whose Selected flag is set; an empty list gives 0. AllStatesList
            ''' is not created by this class, so it must be assigned first or the loop throws a
            ''' NullReferenceException.
            ''' </summary>
            Public Function StatesSelectedCount() As Integer

                Dim theCount As Integer = 0

                For i As Integer = 0 To AllStatesList.Count - 1
                    If AllStatesList(i).Selected Then theCount = theCount + 1
                Next

                Return theCount

            End Function

            ''' <summary>
            ''' Scans from the end so that the highest selected position wins; with states 1 and 4
            ''' selected, it returns 4.
            ''' </summary>
            Public Function FinalSelectedIndex() As Integer

                For i As Integer = AllStatesList.Count - 1 To 0 Step -1
                    If AllStatesList(i).Selected Then Return i
                Next

            End Function

        End Class

#End Region

#Region "Results"

        ''' <summary>
        ''' For each centre (x, y) and radius node of a CenterRadiusSurfaceGrid, stores the force
        ''' FoS, the moment FoS and the slip surface index. The three arrays are XmlIgnore and are
        ''' persisted through the string properties below.
        ''' </summary>
        <System.Serializable()> Public Class FoS_Grid
            <XmlIgnore()> Public FoS_F(,,) As Double
            <XmlIgnore()> Public FoS_M(,,) As Double
            <XmlIgnore()> Public SlipSurfaceIndex(,,) As Integer          'refer to surfacegrid index  
            'the index is redundant to xi, xj, xk;  index for reducing save space

            <XmlElement("XML_FS_F")> Public Property XMLFs_F() As String
                Get
                    ' Each property uses a matching conversion pair: Double for the two FoS arrays
                    ' and Integer for SlipSurfaceIndex. Changing an array's element type means
                    ' changing its StringToArray3D call as well.
                    Return SYMENIA.CalroTec.Utilities.Conversion.Array3DToString(FoS_F, -1)
                End Get
                Set(ByVal value As String)
                    FoS_F = SYMENIA.CalroTec.Utilities.Conversion.StringToArray3D_Double(value)
                End Set
            End Property

            <XmlElement("XML_FS_M")> Public Property XMLFs_M() As String
                Get
                    Return SYMENIA.CalroTec.Utilities.Conversion.Array3DToString(FoS_M, -1)
                End Get
                Set(ByVal value As String)
                    FoS_M = SYMENIA.CalroTec.Utilities.Conversion.StringToArray3D_Double(value)
                End Set
            End Property

            <XmlElement("SIndex")> Public Property XMLSlipSurfaceIndex() As String
                Get
                    Return SYMENIA.CalroTec.Utilities.Conversion.Array3DToString(SlipSurfaceIndex, -1)
                End Get
                Set(ByVal value As String)
                    SlipSurfaceIndex = SYMENIA.CalroTec.Utilities.Conversion.StringToArray3D_Integer(value)
                End Set
            End Property

            ''' <summary>
            ''' ReDim treats the vertex counts as upper bounds, so each dimension gets n+1 slots,
            ''' numbered 0 to n. The loops then set FoS to -999 and the slip index to -1 for indices
            ''' 0 to n-1. When the grid is Nothing, the existing arrays are left as they are, and
            ''' may still be Nothing.
            ''' </summary>
            Public Sub Initialize_FoS_Grid(ByVal aCenterRadiusGrid As CenterRadiusSurfaceGrid)

                If Not aCenterRadiusGrid Is Nothing Then

                    ReDim FoS_F(aCenterRadiusGrid.nVertexCenterX, aCenterRadiusGrid.nVertexCenterY, aCenterRadiusGrid.nVertexRadius)
                    ReDim FoS_M(aCenterRadiusGrid.nVertexCenterX, aCenterRadiusGrid.nVertexCenterY, aCenterRadiusGrid.nVertexRadius)
                    ReDim SlipSurfaceIndex(aCenterRadiusGrid.nVertexCenterX, aCenterRadiusGrid.nVertexCenterY, aCenterRadiusGrid.nVertexRadius)

                    Dim cx As Integer, cy As Integer, cr As Integer

                    For cx = 0 To aCenterRadiusGrid.nVertexCenterX - 1
                        For cy = 0 To aCenterRadiusGrid.nVertexCenterY - 1
                            For cr = 0 To aCenterRadiusGrid.nVertexRadius - 1

                                Me.FoS_F(cx, cy, cr) = -999
                                Me.FoS_M(cx, cy, cr) = -999
                                Me.SlipSurfaceIndex(cx, cy, cr) = -1

                            Next
                        Next
                    Next

                End If

            End Sub

            ''' <summary>
            ''' Reduces along the radius axis at centre (ix, iy). The minimum considers only
            ''' positive FoS values, which skips -999 entries, while the maximum takes any value.
            ''' blnDisp selects the maximum. For example, radii holding -999, 1.40 and 1.12 give a
            ''' minimum of 1.12 with its slip index and a maximum of 1.40. If no value is positive,
            ''' bjs stays Double.MaxValue and SlipSurfaceIndex stays 0.
            ''' </summary>
            Public Function Get_CenterGridMinFoS_Moment(ByVal ix As Integer, ByVal iy As Integer, ByVal blnDisp As Boolean) As FoS_Rmin
                'case current center
                'air case center not exists
                Dim theFS As New FoS_Rmin
                Dim minFS As Double = Double.MaxValue
                Dim maxFS As Double = Double.MinValue
                Dim minSlipIndex As Integer
                Dim maxSlipIndex As Integer
                Dim i As Integer

                For i = 0 To Me.FoS_M.GetUpperBound(2) - 1

                    If Me.FoS_M(ix, iy, i) > 0 AndAlso Me.FoS_M(ix, iy, i) < minFS Then
                        minFS = Me.FoS_M(ix, iy, i)
                        minSlipIndex = Me.SlipSurfaceIndex(ix, iy, i)
                    End If

                    If Me.FoS_M(ix, iy, i) > maxFS Then
                        maxFS = Me.FoS_M(ix, iy, i)
                        maxSlipIndex = Me.SlipSurfaceIndex(ix, iy, i)
                    End If

                Next

                If blnDisp Then
                    theFS.bjs = maxFS
                    theFS.SlipSurfaceIndex = maxSlipIndex
                Else
                    theFS.bjs = minFS
                    theFS.SlipSurfaceIndex = minSlipIndex
                End If

                Return theFS

            End Function

            ''' <summary>
            ''' Performs the same reduction on FoS_F, but takes the loop bound from FoS_M. Both
            ''' arrays must therefore share the same radius length, which Initialize_FoS_Grid gives
            ''' them but which a separate XML load of each string does not check.
            ''' </summary>
            Public Function Get_CenterGridMinFoS_Force(ByVal ix As Integer, ByVal iy As Integer, ByVal blnDisp As Boolean) As FoS_Rmin
                'case current center
                'air case center not exists

                Dim theFS As New FoS_Rmin
                Dim minFS As Double = Double.MaxValue
                Dim maxFS As Double = Double.MinValue
                Dim minSlipIndex As Integer
                Dim maxSlipIndex As Integer

                Dim i As Integer

                For i = 0 To Me.FoS_M.GetUpperBound(2) - 1

                    If Me.FoS_F(ix, iy, i) > 0 AndAlso Me.FoS_F(ix, iy, i) < minFS Then
                        minFS = Me.FoS_F(ix, iy, i)
                        minSlipIndex = Me.SlipSurfaceIndex(ix, iy, i)
                    End If

                    If Me.FoS_F(ix, iy, i) > maxFS Then
                        maxFS = Me.FoS_F(ix, iy, i)
                        maxSlipIndex = Me.SlipSurfaceIndex(ix, iy, i)
                    End If

                Next

                If blnDisp Then
                    theFS.bjs = maxFS
                    theFS.SlipSurfaceIndex = maxSlipIndex
                Else
                    theFS.bjs = minFS
                    theFS.SlipSurfaceIndex = minSlipIndex
                End If

                Return theFS

            End Function

        End Class

#End Region

#Region "Soil"

#Region "Document"

        ''' <summary>
        ''' One support's action on a slice: an index into the involved supports, an acting point,
        ''' the angle Theta, the amount and a dependency flag. New(id) sets only id, so every other
        ''' field keeps its default of 0, False or an empty point.
        ''' </summary>
        <System.Serializable()> Public Structure SliceSupport

            'access from everywhere for everyone
            Public support_involved_Index As Integer

            'after vertical each should perserve there actingpoint based on this
            Public actingPoint As SIMPLE_2D_POINT_D

            Public Theta As Double
            Public Amount As Double
            Public FofSDependent As Boolean           'only for passive tieback or 1 per influence zone  !

            Public id As Integer

            Public Sub New(ByVal id As Integer)
                Me.id = id
            End Sub

        End Structure

#End Region
#Region "Load"

        <System.Serializable()> Partial Public Class LineLoad

            Public loadID As Integer
            Public blnHaveBeenAssigned As Boolean
            Public StartingPoint, ActingPoint As SIMPLE_2D_POINT_D
            Public Omega As Double     'pileShearLoad;

            Public Magnitude As Double
            'in degree; clock wise!
            'Magnitude And Anglefrom cannot be changed !!

            Public Anglefrom As Double    ' this one has different meaning to Truss [external input! user input!]
            '0----------> x degree + L = 90; L clock is from each other

            'Angle1  will cause problem to the
            'now angle1 will be overwrite by the calculation    ' from S to E  ---> in S point counter-clock-wise
            Public AngleBoundary As Double   '[automatically calculated]
            Public Prob As ProbabilityParameters   'for MC or Discrete Probability

            Public StageFactors As List(Of Double)
            Public StageDynamicMultipliers As List(Of Integer)

            'to subclient (last element of the selected staged)

            'showing should be hard coded !

            Public Function stageFactor(ByVal stageIndex As Integer) As Double

                ' Returns 1.0 (the full load) when the list is Nothing, the index is negative, the
                ' list is empty, or the software is EVNERA. The staged factors are used in every
                ' other product.
                If Not StageFactors Is Nothing AndAlso stageIndex >= 0 AndAlso GlobalSettings.SoftwareID <> GlobalSettings.SYMENIA_SOFTWARE.EVNERA Then
                    If StageFactors.Count > stageIndex Then Return StageFactors(stageIndex)
                    If StageFactors.Count > 0 Then Return StageFactors(StageFactors.Count - 1)
                End If

                'adjust to single value
                Return 1.0

            End Function

            ''' <summary>
            ''' Returns the share of the load added at one stage. An unstaged load adds its full 1.0
            ''' at stage 0 and 0 after that. A staged load returns the first factor at stage 0 and
            ''' the difference from the previous factor later on. With factors {0.2, 0.6, 1.0}, the
            ''' stages give 0.2, 0.4 and 0.4, and the increments up to stage k add up to
            ''' StageFactors(k). Unlike stageFactor, this method does not clamp to the last factor:
            ''' a stage beyond the list gives 0.
            ''' </summary>
            Public Function stageFactorIncrement(ByVal stageIndex As Integer) As Double

                If Not blnStageIt AndAlso stageIndex = 0 Then
                    Return 1.0
                ElseIf blnStageIt AndAlso Not StageFactors Is Nothing AndAlso StageFactors.Count > stageIndex Then
                    If stageIndex = 0 Then Return StageFactors(stageIndex)
                    ' For stages after 0, the increment is the difference between consecutive
                    ' cumulative factors; with {0.2, 0.6}, stage 1 gives 0.6 - 0.2 = 0.4.
                    Return StageFactors(stageIndex) - StageFactors(stageIndex - 1)
                Else
                    Return 0.0
                End If

            End Function

        End Class

#End Region

#End Region

    End Class


End Namespace
