' Holds one soil's classification record for the USDA, USCS and AASHTO systems: stored texture
' names, classified flags, Atterberg limits, AASHTO group data and a list of known textures. The
' Atterberg values feed Calculate_PlasticityIndex and Validated, while the sieve-passing helpers
' work on a GrainsizeDistribution passed in each time rather than on stored state.
' getClassification fills the fields from the first row of a table looked up by SoilGUID, so
' SoilGUID must be set before it is called; insertClassification hands the whole object to
' Instance for saving. getTextureList fills the shared texture list, which getOneTexture and the
' per-system list properties then read. GenerateUSDAGraph builds a clay-versus-sand chart of fixed
' boundary lines plus the soil's own point.
Imports SYMENIA.Model
Imports SYMENIA.RenleLor5.DBController
Imports SYMENIA.SVSFEModels
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SYMENIAGraphExpertInterfaces
Imports SYMENIA.SYMENIAGraphExpertWrapper
Imports SYMENIA.SYMENIAUtilities
Imports SYMENIA.View

Namespace SVSFEModels.Materials
''' <summary>
''' A class to hold information for soil classification
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public Class Classification
    Implements AcceptsVisitors

    ''' <summary>
    ''' Stays Guid.Empty until the two-argument constructor, MemberCopy or the SoilGUID setter
    ''' assigns it; getClassification uses it as its lookup key.
    ''' </summary>
    Private _SoilGUID As Guid = Guid.Empty
    Private _SoilID As String = ""

    'for texture values
    Private _USDA_Texture As String = ""    'Value saved in the database
    ''' <summary>
    ''' Texture fields hold the text names read from and written to the database; the matching
    ''' Classified flags record separately whether each system has produced a result.
    ''' </summary>
    Private _USCS_Texture As String = ""    'Value saved in the database

    'classification results
    Private _USDA_Classified As Boolean = False
    ''' <summary>
    ''' Both flags start False and are only changed through their setters, MemberCopy or
    ''' getClassification.
    ''' </summary>
    Private _USCS_Classified As Boolean = False

    'Atterberg Input values
    Private _plastic_limit As Nullable(Of Double)
    ''' <summary>
    ''' Atterberg values are Nullable so that "not entered" (Nothing) stays distinct from a real 0;
    ''' Validated treats Nothing as invalid.
    ''' </summary>
    Private _liquid_limit As Nullable(Of Double)
    ''' <summary>
    ''' Normally derived by Calculate_PlasticityIndex, but it can also be set directly or loaded
    ''' from the database, so nothing forces it to equal liquid limit minus plastic limit.
    ''' </summary>
    Private _plasticity_index As Nullable(Of Double)

    'stores textures fro USCS and USDA
    Private _textureList As List(Of Texture) = New List(Of Texture)

    'Is this a user defined texture
    Private _userDefined As Boolean = False

    ''' <summary>
    ''' AASHTO fields mirror the USDA/USCS pair (texture plus flag) and add the soil group text and
    ''' an integer group index, which defaults to 0.
    ''' </summary>
    Private _AASHTO_Texture As String = ""
    Private _AASHTO_Classified As Boolean = False
    Private _AASHTO_SoilGroup As String = ""
    Private _AASHTO_GroupIndex As Integer = 0

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Constructor for a given soil
    ''' </summary>
    ''' <param name="sGUID">GUID of the soil</param>
    ''' <param name="sID">ID of the soil</param>
    ''' <remarks></remarks>
    Public Sub New(sGUID As Guid, sID As String)
        ' Only the identity is set; every other field keeps its declared default until loaded or
        ' assigned.
        _SoilGUID = sGUID
        _SoilID = sID

    End Sub

    ''' <summary>
    ''' Copy Constructor
    ''' </summary>
    ''' <param name="s"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal s As Classification)
        ' Delegates to MemberCopy, so any field added to the class must also be added there for
        ' copies to carry it.
        Me.MemberCopy(s)
    End Sub

    ''' <summary>
    ''' Copy the members of class
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <remarks></remarks>
    Public Sub MemberCopy(obj As Object)
        ' CType throws InvalidCastException if obj is not a Classification, and a Nothing argument
        ' fails on the first field access below.
        Dim class_source = CType(obj, Classification)

        _SoilGUID = class_source._SoilGUID
        _SoilID = class_source._SoilID

        _USDA_Texture = class_source._USDA_Texture
        _USCS_Texture = class_source._USCS_Texture

        _USDA_Classified = class_source._USDA_Classified
        _USCS_Classified = class_source._USCS_Classified

        _plastic_limit = class_source._plastic_limit
        _liquid_limit = class_source._liquid_limit
        _plasticity_index = class_source._plasticity_index

        _userDefined = class_source._userDefined

        ' _Error is declared further down, beside ErrorMsg, and is copied with the rest so the
        ' copy reports the same message.
        _Error = class_source._Error

        ' A new list is built from the source's items: adding or removing entries in the copy
        ' leaves the source's list alone, but both lists point to the same Texture objects.
        _textureList = New List(Of Texture)(class_source._textureList)

        'AASHTO
        _AASHTO_Classified = class_source._AASHTO_Classified
        _AASHTO_GroupIndex = class_source._AASHTO_GroupIndex
        _AASHTO_SoilGroup = class_source._AASHTO_SoilGroup
        _AASHTO_Texture = class_source._AASHTO_Texture

    End Sub

    ''' <summary>
    ''' Calculates Plasticty Index based on the Liquid Limit and Plastic Limit.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Calculate_PlasticityIndex()

        ' Either limit being Nothing leaves Plasticity_Index untouched, so an earlier value
        ' survives; both values are non-null inside this block.
        If (Me.Liquid_Limit IsNot Nothing And Me.Plastic_Limit IsNot Nothing) Then
            ' Example: liquid 45 and plastic 20 give 25; liquid 18 with plastic 20 gives 0, as
            ' does any negative limit, so the index is never negative.
            If Me.Liquid_Limit >= 0 And _plastic_limit >= 0 Then
                If Me.Liquid_Limit > _plastic_limit Then
                    Me.Plasticity_Index = Me.Liquid_Limit - _plastic_limit
                Else
                    Me.Plasticity_Index = 0
                End If
            Else
                Me.Plasticity_Index = 0
            End If
        End If
    End Sub

#Region "Grainsize"

    ''' <summary>
    ''' % of soil that passes the 200 sieve for USCS system
    ''' </summary>
    ''' <remarks></remarks>
    Public Function USCS_Pass200(ByVal Grainsize As GrainsizeDistribution) As Double
        ' NaN rather than 0 marks "no distribution", so callers can tell missing data from a real
        ' 0 %.
        If Grainsize Is Nothing Then
            Return Double.NaN
        End If

        ' All three fractions must pass the validator even though sand is not summed here; one bad
        ' value makes the whole result NaN.
        If (Validator.IsValidDouble(Grainsize.USCS_Percent_Silt) AndAlso Validator.IsValidDouble(Grainsize.USCS_Percent_Sand) AndAlso Validator.IsValidDouble(Grainsize.USCS_Percent_Clay)) Then
            ' Passing the 200 sieve counts only the fine fractions: silt 30 and clay 20 give 50.
            Return Grainsize.USCS_Percent_Silt + Grainsize.USCS_Percent_Clay
        End If

        Return Double.NaN
    End Function

    ''' <summary>
    ''' % of soil that passes the 4 sieve for USCS system
    ''' </summary>
    ''' <remarks></remarks>
    Public Function USCS_Pass4(ByVal Grainsize As GrainsizeDistribution) As Double
        If Grainsize Is Nothing Then
            Return Double.NaN
        End If

        If (Validator.IsValidDouble(Grainsize.USCS_Percent_Silt) AndAlso Validator.IsValidDouble(Grainsize.USCS_Percent_Sand) AndAlso Validator.IsValidDouble(Grainsize.USCS_Percent_Clay)) Then
            ' All three fractions are summed: silt 30, clay 20 and sand 40 give 90.
            Return Grainsize.USCS_Percent_Clay + Grainsize.USCS_Percent_Sand + Grainsize.USCS_Percent_Silt
        End If

        Return Double.NaN
    End Function

    ''' <summary>
    ''' % of soil that passes the 200 sieve for AASHTO system
    ''' </summary>
    ''' <remarks></remarks>
    Public Function AASHTO_Pass200(ByVal Grainsize As GrainsizeDistribution) As Double
        If Grainsize Is Nothing Then
            Return Double.NaN
        End If

        ' Same rule as the USCS version, but read from the AASHTO fractions of the distribution.
        If (Validator.IsValidDouble(Grainsize.AASHTO_Percent_Silt) AndAlso Validator.IsValidDouble(Grainsize.AASHTO_Percent_Sand) AndAlso Validator.IsValidDouble(Grainsize.AASHTO_Percent_Clay)) Then
            Return Grainsize.AASHTO_Percent_Silt + Grainsize.AASHTO_Percent_Clay
        End If

        Return Double.NaN
    End Function

    ''' <summary>
    ''' % of soil that passes the 10 sieve for AASHTO system
    ''' </summary>
    ''' <remarks></remarks>
    Public Function AASHTO_Pass10(ByVal Grainsize As GrainsizeDistribution) As Double
        If (Grainsize Is Nothing) Then
            Return Double.NaN
        End If

        If (Validator.IsValidDouble(Grainsize.AASHTO_Percent_Silt) AndAlso Validator.IsValidDouble(Grainsize.AASHTO_Percent_Sand) AndAlso Validator.IsValidDouble(Grainsize.AASHTO_Percent_Clay)) Then
            ' Sums silt, clay and sand from the AASHTO fractions; with 30, 20 and 40 the result is
            ' 90.
            Return Grainsize.AASHTO_Percent_Silt + Grainsize.AASHTO_Percent_Clay + Grainsize.AASHTO_Percent_Sand
        End If

        Return Double.NaN
    End Function

    ''' <summary>
    ''' % of soil that passes the 40 sieve for AASHTO system
    ''' </summary>
    ''' <param name="Grainsize">Grainsize Distribution to base pass 40 on</param>
    ''' <param name="unitType">SI/US units</param>
    ''' <remarks></remarks>
    Public Function AASHTO_Pass40(ByVal Grainsize As GrainsizeDistribution, ByVal unitType As GeneralDEF.UNIT_TYPE) As Double

        ' The metric size is used only when unitType is METRIC; every other unit type gets the
        ' second value, so the size matches the units the distribution's fit parameters were built
        ' in.
        Dim SieveSize As Single = IIf(unitType = GeneralDEF.UNIT_TYPE.METRIC, 0.425, 0.01673225)
        ' Assigning Nothing to a Single gives 0, so a Grainsize_Stats value matching none of the
        ' three branches, or data that fails validation, returns 0.
        Dim Percent_Pass As Single = Nothing

        ' The distribution's mode is chosen by exact, case-sensitive string match; the fitted
        ' modes evaluate the shared genu_g or genu_bi curve at the sieve size.
        If Grainsize.Grainsize_Stats = "Unimodal" Then
            Percent_Pass = GrainsizeDistribution.genu_g(SieveSize, Grainsize.agr, Grainsize.ngr, Grainsize.mgr, Grainsize.hrgr, Grainsize.Smallest_Particle_Size)

        ElseIf (Grainsize.Grainsize_Stats = "Bimodal") Then
            Percent_Pass = GrainsizeDistribution.genu_bi(SieveSize, Grainsize.Bimodal_Split, Grainsize.abi, Grainsize.nbi, Grainsize.mbi, Grainsize.jbi, Grainsize.kbi, Grainsize.lbi, Grainsize.hrbi, Grainsize.Smallest_Particle_Size)

        ElseIf (Grainsize.Grainsize_Stats = "Data") Then
            If Validator.IsValidDouble(Grainsize.AASHTO_Percent_Silt) AndAlso Validator.IsValidDouble(Grainsize.AASHTO_Percent_Sand) AndAlso Validator.IsValidDouble(Grainsize.AASHTO_Percent_Clay) Then
                ' Only sand is halved because of operator precedence: silt 30, clay 20 and sand 40
                ' give 30 + 20 + 20 = 70.
                Percent_Pass = Grainsize.AASHTO_Percent_Silt + Grainsize.AASHTO_Percent_Clay + Grainsize.AASHTO_Percent_Sand / 2.0
            End If

        End If

        ' Negative results are raised to 0; values above 100 are not limited here.
        If Percent_Pass < 0 Then
            Percent_Pass = 0
        End If

        Return Percent_Pass

    End Function

#End Region

#Region "Save Retrieve"
    ''' <summary>
    ''' Save classification to the Database
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function insertClassification() As Boolean
        ' Returns whatever Instance().InsertClassification reports for this object, with no
        ' handling of exceptions at this level.
        Return Instance().InsertClassification(Me)
    End Function

    ''' <summary>
    ''' Gets the Classification for the class's current soil GUID number
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getClassification() As Boolean
        ' Any exception becomes a False return; because fields are assigned one after another, a
        ' failure partway can leave some fields loaded and others unchanged.
        Try
            Dim table_classification As DataTable = Instance.GetClassification(_SoilGUID)

            If table_classification Is Nothing Then
                Return False
            Else
                ' Only the first row is read even if the GUID matches several; SoilGUID and SoilID
                ' are never changed by loading.
                If table_classification.Rows.Count > 0 Then
                    Me.USDA_Texture = convertDBString(table_classification.Rows(0)("USDA_Texture"))
                    Me.USCS_Texture = convertDBString(table_classification.Rows(0)("USCS_Texture"))
                    Me.USDA_Classified = convertDBBoolean(table_classification.Rows(0)("USDA_Classified"))
                    Me.USCS_Classified = convertDBBoolean(table_classification.Rows(0)("USCS_Classified"))
                    Me.Plastic_Limit = convertDBDoubleToNullable(table_classification.Rows(0)("Plastic_Limit"))
                    Me.Liquid_Limit = convertDBDoubleToNullable(table_classification.Rows(0)("Liquid_Limit"))
                    ' The stored index is loaded as it is and not recomputed from the two limits.
                    Me.Plasticity_Index = convertDBDoubleToNullable(table_classification.Rows(0)("Plasticity_Index"))
                    Me.User_Defined = convertDBBoolean(table_classification.Rows(0)("User_Defined"))

                    'AASHTO
                    Me.AASHTO_Classified = convertDBBoolean(table_classification.Rows(0)("AASHTO_Classified"))
                    Me.AASHTO_Texture = convertDBString(table_classification.Rows(0)("AASHTO_Texture"))
                    Me.AASHTO_GroupIndex = convertDBInteger(table_classification.Rows(0)("AASHTO_GroupIndex"))
                    Me.AASHTO_SoilGroup = convertDBString(table_classification.Rows(0)("AASHTO_SoilGroup"))

                Else
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Gets one texture from the Texture List
    ''' </summary>
    ''' <param name="id">ID of the texture to find</param>
    ''' <returns>ptr to the texture with try id, Nothing if not found</returns>
    ''' <remarks></remarks>
    Public Function getOneTexture(ByVal id As Integer) As Texture
        ' Checked because the TextureList setter accepts Nothing, even though the field starts as
        ' an empty list.
        If TextureList IsNot Nothing Then
            For Each item As Texture In TextureList
                ' Linear search that returns the first match, so with duplicate IDs the later
                ' entries are never returned.
                If item.Texture_ID = id Then
                    Return item
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Gets the list of Textures from the database
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getTextureList() As Boolean
        Try
            ' When the table has rows, _textureList is replaced by a new list holding those rows,
            ' so each call leaves one entry per row.
            Dim textures As DataTable = Instance.GetTexture

            ' A Nothing or empty table returns False and leaves the current _textureList as it
            ' was.
            If textures Is Nothing Then
                Return False
            Else
                If textures.Rows.Count > 0 Then
                    _textureList = New List(Of Texture)

                    ' If a row throws partway through, _textureList keeps the new, partly filled
                    ' list and the method returns False.
                    For x As Integer = 0 To textures.Rows.Count - 1
                        Dim NewTexture As Texture = New Texture()

                        NewTexture.Texture_ID = convertDBInteger(textures.Rows(x)("Texture_id"))
                        NewTexture.System = convertDBString(textures.Rows(x)("System"))
                        NewTexture.Abbreviation = convertDBString(textures.Rows(x)("Abbreviation"))
                        ' The database column "Texture" is stored in the cla property of each
                        ' Texture.
                        NewTexture.cla = convertDBString(textures.Rows(x)("Texture"))
                        _textureList.Add(NewTexture)

                    Next
                Else
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Generates the graph data for USDA Classificaion
    ''' </summary>
    ''' <param name="theModel"></param>
    ''' <remarks></remarks>
    Public Sub GenerateUSDAGraph(ByVal theModel As LanroRenModel, ByVal theChartData As SYMENIAGraphDataD, ByVal theChartTemplate As SYMENIAGraphTemplate, ByVal fClay As Double, ByVal fSand As Double)


        Try
            ' Because both chart arguments are passed ByVal, the new object or cleared data is the
            ' one this method fills.
            If theChartData Is Nothing Then
                theChartData = New SYMENIAGraphDataD
            Else
                theChartData.clear()
            End If

            ' The template always comes from the model's template collection under key 394, not
            ' from the argument passed in, and its old series are cleared first so repeated calls
            ' don't stack lines.
            theChartTemplate = theModel.viewTemplate.AllSYMENIAGraphTemplates.ItemByKey(394) ' usda_classification
            theChartTemplate.ClearSeries()

            theChartTemplate.Title = "USDA Classification"

            ' Axes are clay percentage on x and sand percentage on y, so every boundary point
            ' below is a (clay %, sand %) pair.
            theChartTemplate.SetLabelAndUnitsX("Clay", "%")
            theChartTemplate.SetLabelAndUnitsY("Sand", "%")
            Dim xvalues = New List(Of Double)
            Dim yvalues = New List(Of Double)

            xvalues.Add(0) : yvalues.Add(100)
            ' The line from (0,100) to (100,0) marks clay + sand = 100, the outer edge of the
            ' chart's valid region.
            xvalues.Add(100) : yvalues.Add(0)
            ' Each series repeats the same order: define the series, label it, then add its data,
            ' so definitions and data stay in step one for one.
            theChartTemplate.AddSeriesDefinition(171, 400, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.LINE_TEMPLATE_SETTING)
            theChartTemplate.AddSeriesLabel("Boundary", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)

            theChartData.AddASeries(xvalues, yvalues)


            xvalues = New List(Of Double)
            yvalues = New List(Of Double)

            xvalues.Add(0) : yvalues.Add(85)
            xvalues.Add(10) : yvalues.Add(90)
            theChartTemplate.AddSeriesDefinition(171, 400, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.LINE_TEMPLATE_SETTING)
            theChartTemplate.AddSeriesLabel("Sand", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)

            theChartData.AddASeries(xvalues, yvalues)


            xvalues = New List(Of Double)
            yvalues = New List(Of Double)

            xvalues.Add(0) : yvalues.Add(69)
            xvalues.Add(15) : yvalues.Add(85)
            theChartTemplate.AddSeriesDefinition(171, 400, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.LINE_TEMPLATE_SETTING)
            theChartTemplate.AddSeriesLabel("Loamy Sand", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)

            theChartData.AddASeries(xvalues, yvalues)

            xvalues = New List(Of Double)
            yvalues = New List(Of Double)

            ' Several boundaries are polylines; this one runs from (0,49) to (28,22) and then
            ' straight down to (28,0).
            xvalues.Add(0) : yvalues.Add(49)
            xvalues.Add(28) : yvalues.Add(22)
            xvalues.Add(28) : yvalues.Add(0)
            theChartTemplate.AddSeriesDefinition(171, 400, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.LINE_TEMPLATE_SETTING)
            theChartTemplate.AddSeriesLabel("Silt Loam", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)

            theChartData.AddASeries(xvalues, yvalues)

            xvalues = New List(Of Double)
            yvalues = New List(Of Double)

            xvalues.Add(9) : yvalues.Add(41)
            xvalues.Add(9.6) : yvalues.Add(51)
            xvalues.Add(20) : yvalues.Add(51)
            theChartTemplate.AddSeriesDefinition(171, 400, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.LINE_TEMPLATE_SETTING)
            theChartTemplate.AddSeriesLabel("Sandy Loam", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)

            theChartData.AddASeries(xvalues, yvalues)

            xvalues = New List(Of Double)
            yvalues = New List(Of Double)

            xvalues.Add(0) : yvalues.Add(20)
            xvalues.Add(12) : yvalues.Add(8)
            xvalues.Add(12) : yvalues.Add(0)
            theChartTemplate.AddSeriesDefinition(171, 400, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.LINE_TEMPLATE_SETTING)
            theChartTemplate.AddSeriesLabel("Silt", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)

            theChartData.AddASeries(xvalues, yvalues)

            xvalues = New List(Of Double)
            yvalues = New List(Of Double)

            xvalues.Add(20) : yvalues.Add(80)
            xvalues.Add(20) : yvalues.Add(51)
            xvalues.Add(28) : yvalues.Add(45)
            xvalues.Add(35) : yvalues.Add(45)
            xvalues.Add(35) : yvalues.Add(64)
            theChartTemplate.AddSeriesDefinition(171, 400, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.LINE_TEMPLATE_SETTING)
            theChartTemplate.AddSeriesLabel("Sandy Clay Loam", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)

            theChartData.AddASeries(xvalues, yvalues)

            xvalues = New List(Of Double)
            yvalues = New List(Of Double)

            xvalues.Add(55) : yvalues.Add(45)
            xvalues.Add(28) : yvalues.Add(45)
            xvalues.Add(28) : yvalues.Add(19)
            xvalues.Add(40) : yvalues.Add(19)
            xvalues.Add(40) : yvalues.Add(45)
            theChartTemplate.AddSeriesDefinition(171, 400, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.LINE_TEMPLATE_SETTING)
            theChartTemplate.AddSeriesLabel("Clay Loam", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)

            theChartData.AddASeries(xvalues, yvalues)

            xvalues = New List(Of Double)
            yvalues = New List(Of Double)

            xvalues.Add(40) : yvalues.Add(0)
            xvalues.Add(40) : yvalues.Add(19)
            xvalues.Add(59) : yvalues.Add(0)
            theChartTemplate.AddSeriesDefinition(171, 400, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.LINE_TEMPLATE_SETTING)
            theChartTemplate.AddSeriesLabel("Sandy Clay", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)

            theChartData.AddASeries(xvalues, yvalues)

            ' Both fractions must be non-negative; a NaN fails the comparison, so the soil point
            ' is left out and only the boundaries are drawn.
            If ((fClay >= 0) AndAlso (fSand >= 0)) Then

                xvalues = New List(Of Double)
                yvalues = New List(Of Double)

                ' Inputs are fractions scaled to percent: fClay 0.25 and fSand 0.40 plot at (25,
                ' 40).
                xvalues.Add(fClay * 100) : yvalues.Add(fSand * 100)
                ' The soil point uses a different series setting, display type and colour source
                ' from the boundary lines, so it stands apart from them.
                theChartTemplate.AddSeriesDefinition(171, 279, SYMENIAGraphTemplate.SERIES_DISPLAY_TYPE.LINE_AND_POINTS, SYMENIAGraphTemplate.SERIES_COLOR_SOURCE.CONTOUR_COLOR)
                theChartTemplate.AddSeriesLabel("Soil", SYMENIAGraphTemplate.SERIES_LABEL_LOCATION.HEAD, True)

                theChartData.AddASeries(xvalues, yvalues)
            End If

        Catch ex As Exception

        End Try

    End Sub

#Region "Check"

    ''' <summary>
    ''' checks if the soil is valid
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Validated() As Boolean

        ' Each value must be present and pass the validator; the check does not compare the three
        ' values with each other, so call Calculate_PlasticityIndex first if the index should
        ' follow the limits.
        If Plastic_Limit Is Nothing OrElse (Not Validator.IsValidDouble(Me.Plastic_Limit)) Then
            Return False
        ElseIf Liquid_Limit Is Nothing OrElse (Not Validator.IsValidDouble(Me.Liquid_Limit)) Then
            Return False
        ElseIf Plasticity_Index Is Nothing OrElse (Not Validator.IsValidDouble(Me.Plasticity_Index)) Then
            Return False
        End If

        Return True
    End Function


#End Region

#Region "Properties"

    Public Property SoilGUID() As Guid
        Get
            Return Me._SoilGUID
        End Get
        Set(ByVal value As Guid)
            _SoilGUID = value
        End Set
    End Property

    Public Property SoilID() As String
        Get
            Return Me._SoilID
        End Get
        Set(ByVal value As String)
            _SoilID = value
        End Set
    End Property

    Public Property USDA_Texture() As String
        Get
            Return Me._USDA_Texture
        End Get
        Set(ByVal value As String)
            Me._USDA_Texture = value
        End Set
    End Property

    Public Property USCS_Texture() As String
        Get
            Return Me._USCS_Texture
        End Get
        Set(ByVal value As String)
            Me._USCS_Texture = value
        End Set
    End Property

    Public Property USDA_Classified() As Boolean
        Get
            Return Me._USDA_Classified
        End Get
        Set(ByVal value As Boolean)
            Me._USDA_Classified = value
        End Set
    End Property

    Public Property USCS_Classified() As Boolean
        Get
            Return Me._USCS_Classified
        End Get
        Set(ByVal value As Boolean)
            Me._USCS_Classified = value
        End Set
    End Property


    Public Property Plastic_Limit() As Nullable(Of Double)
        Get
            Return Me._plastic_limit
        End Get
        Set(ByVal value As Nullable(Of Double))
            Me._plastic_limit = value
        End Set
    End Property

    Public Property Liquid_Limit() As Nullable(Of Double)
        Get
            Return Me._liquid_limit
        End Get
        Set(ByVal value As Nullable(Of Double))
            Me._liquid_limit = value
        End Set
    End Property

    Public Property Plasticity_Index() As Nullable(Of Double)
        Get
            Return Me._plasticity_index
        End Get
        Set(ByVal value As Nullable(Of Double))
            Me._plasticity_index = value
        End Set
    End Property

    ''' <summary>
    ''' Left out of XML serialization, so XML output carries the classification values without the
    ''' texture list; binary serialization under Serializable still includes the field.
    ''' </summary>
    <Xml.Serialization.XmlIgnoreAttribute()>
    Public Property TextureList() As List(Of Texture)
        Get
            Return _textureList
        End Get
        Set(value As List(Of Texture))
            _textureList = value
        End Set
    End Property

    Public ReadOnly Property USDATextureList() As List(Of Texture)
        Get
            ' A new list is built on every get, so adding to the returned list does not change
            ' _textureList; matching on System is case-insensitive through ToUpper.
            Dim usdaList As New List(Of Texture)

            If _textureList IsNot Nothing Then
                For Each item As Texture In _textureList
                    If item.System.ToUpper() = "USDA" Then
                        usdaList.Add(item)
                    End If
                Next
            End If

            Return usdaList
        End Get


    End Property

    Public ReadOnly Property USCSTextureList() As List(Of Texture)
        Get
            Dim uscsList As New List(Of Texture)

            If _textureList IsNot Nothing Then
                For Each item As Texture In _textureList
                    ' Same filter as the USDA list, keeping entries whose System is "USCS" in any
                    ' letter case.
                    If item.System.ToUpper() = "USCS" Then
                        uscsList.Add(item)
                    End If
                Next
            End If

            Return uscsList
        End Get

    End Property

    Public ReadOnly Property AASHTOTextureList() As List(Of Texture)
        Get
            Dim aashtoList As New List(Of Texture)

            If _textureList IsNot Nothing Then
                For Each item As Texture In _textureList
                    ' Same filter again, for entries whose System is "AASHTO".
                    If item.System.ToUpper() = "AASHTO" Then
                        aashtoList.Add(item)
                    End If
                Next
            End If

            Return aashtoList
        End Get

    End Property

    Public Property User_Defined As Boolean
        Get
            Return _userDefined
        End Get
        Set(value As Boolean)
            _userDefined = value
        End Set
    End Property


    Private _Error As String = ""
    ''' <summary>
    ''' Read-only from outside; the message is set within the class, and MemberCopy carries it over
    ''' to copies.
    ''' </summary>
    Public ReadOnly Property ErrorMsg() As String
        Get
            Return _Error
        End Get
    End Property
    Public Property AASHTO_Texture() As String
        Get
            Return _AASHTO_Texture
        End Get
        Set(value As String)
            _AASHTO_Texture = value
        End Set
    End Property

    Public Property AASHTO_Classified() As Boolean
        Get
            Return _AASHTO_Classified
        End Get
        Set(value As Boolean)
            _AASHTO_Classified = value
        End Set
    End Property

    Public Property AASHTO_SoilGroup() As String
        Get
            Return _AASHTO_SoilGroup
        End Get
        Set(value As String)
            _AASHTO_SoilGroup = value
        End Set
    End Property

    Public Property AASHTO_GroupIndex() As Integer
        Get
            Return _AASHTO_GroupIndex
        End Get
        Set(value As Integer)
            _AASHTO_GroupIndex = value
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Hands this object to the visitor, which chooses what to do with a Classification.
    ''' </summary>
    Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
        visitor.Visit(Me)
    End Sub
End Class

End Namespace
