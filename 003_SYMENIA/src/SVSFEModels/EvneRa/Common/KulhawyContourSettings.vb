' Holds contour display settings for a set of result states and variables: per-state default
' maximum and minimum ranges, one contour range, level count and digit count per variable, and one
' layer setting per region. Initialize must run after every state's data and the variable names
' are loaded. It fills all arrays, picks the default variable, rebuilds the region layers and
' pushes evenly spaced levels for the chosen variable into the inherited color map. Later changes
' through VariableIndex, SetRange, NumContourLevels and the XML setters rebuild those levels
' through TemporarySetColorMapContourLevelsHelper. The private arrays reach XML only through the
' flattened XML properties, and MemberCopy deep-copies them for Clone.
Imports SYMENIA.CalroTec.Utilities

Namespace SVSFEModels.EvneRa.Common

    <Serializable()> Public Class KulhawyContourSettings
        Inherits SYMENIA.SYMENIABaseClass.SYMENIAContourSettings

        ''' <summary>
        ''' One CONTOUR entry per region, in region order; Reset_LayerInfoList and
        ''' Update_LayerInfoList rebuild it to the region count of the first state.
        ''' </summary>
        <System.Xml.Serialization.XmlArray("Kulhawy_Contour_Setting"), System.Xml.Serialization.XmlArrayItem("C", GetType(SVSBEMesh.LayerSettingStructures.CONTOUR))> Public LayerInfoList As New ArrayList

        ''' <summary>
        ''' One-based state number; GetDefaultMaxMin subtracts 1 to reach the first dimension of
        ''' _defaultMaxMin, so state 1 reads row 0.
        ''' </summary>
        Private currentState As Integer = 1 'Starting with the first field state, but it could be the last


        ''' <summary>
        ''' Besides naming the variables, its upper bound sizes the per-variable arrays that
        ''' NumContourLevels and ContourDigits create on demand.
        ''' </summary>
        <System.Xml.Serialization.XmlArray("Variable_Names"), System.Xml.Serialization.XmlArrayItem("VN")> _
        Public VariableNames() As String
        ''' <summary>
        ''' Indexed (state, variable, k), where k = 0 holds the maximum and k = 1 the minimum read
        ''' from that state in Initialize.
        ''' </summary>
        Private _defaultMaxMin(,,) As Double
        ''' <summary>
        ''' Indexed (variable, k) with the same k layout: 0 is the maximum and 1 the minimum of the
        ''' range the contour levels span.
        ''' </summary>
        Private _contourMaxMin(,) As Double
        ''' <summary>
        ''' Level count per variable, defaulting to 10; TemporarySetColorMapContourLevelsHelper
        ''' makes this many levels.
        ''' </summary>
        Private _contourNumLevels() As Integer
        ''' <summary>
        ''' Digit count per variable, starting at -1, and copied to GetColorMap.Digits whenever the
        ''' variable is applied.
        ''' </summary>
        Private _contourDigits() As Integer
        ''' <summary>
        ''' Selected variable index; -1 means none yet, and members that index arrays with it
        ''' directly fail until a valid index is set.
        ''' </summary>
        Private _theVariable As Integer = -1
        ''' <summary>
        ''' Upper bound of the state dimension (state count minus 1); XMLn is the upper bound of the
        ''' variable dimension. The XML flattening uses both as loop bounds.
        ''' </summary>
        Public XMLm As Integer
        Public XMLn As Integer


        ''' <summary>
        '''Where or not to show legend.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' 
        Public ShowLegend As Boolean = True

        ''' <summary>
        ''' Initialize stores the file date it is given here and clears the warning flag; MemberCopy
        ''' carries both over.
        ''' </summary>
        Public TRNFileWriteDate As DateTime = DateTime.MinValue
        Public TRNFileWriteDateWarningGiven As Boolean = False
        ''' <summary>
        ''' Excluded from XML, and MemberCopy leaves it alone, so a loaded or cloned instance holds
        ''' only the fresh object from this initializer; the same holds for calculatedFill.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnore()> Public calculatedLines As SVCommon.Geometry.ContourLinesd = New SVCommon.Geometry.ContourLinesd
        <System.Xml.Serialization.XmlIgnore()> Public calculatedFill As SVCommon.Geometry.ContourFilld = New SVCommon.Geometry.ContourFilld

        Public Sub New()
            ContourTemplateKey = 394
        End Sub

        ''' <summary>
        ''' Should only be run once when defaultMaxMin array is created.
        ''' Calculates the contour max/min, numLevels, and digits for each variable and each state.
        ''' At the time all the states are already loaded with data and variable names are initialized.
        ''' </summary>
        ''' <param name="theVariableNames"></param>
        ''' <remarks></remarks>
        ''' 
        Public Sub Initialize(ByVal SystemType As GeneralDEF.SYSTEM_TYPE, ByVal theVariableNames() As String, ByVal AllStates As Generic.List(Of SVSBEMesh.OneState), ByVal theFileWriteDate As DateTime)
            ' SetDefaultVariable runs before the arrays are re-dimensioned, so its VariableIndex
            ' setter sees arrays from any earlier Initialize or none at all. The levels for the
            ' final variable are pushed again near the end.
            LayerInfoList.Clear()
            VariableNames = theVariableNames
            Call SetDefaultVariable(SystemType)
            ' With an empty AllStates, XMLm is -1 and the state loop does not run. The region
            ' count stays 0 and every range keeps its starting sentinels.
            XMLm = AllStates.Count - 1
            XMLn = UBound(VariableNames)
            ReDim _defaultMaxMin(XMLm, XMLn, 1)
            ReDim _contourMaxMin(XMLn, 1)
            ReDim _contourNumLevels(XMLn)
            ReDim _contourDigits(XMLn)
            Dim totalNumberOfRegions As Integer
            Dim theCurrentState As SVSBEMesh.OneState
            '*******testing code********
            ' Adding this code because the contourLevels are Nothing and the legend turns up blank.

            Dim allSelectedContourMaxMin(XMLn, 1) As Double
            ' These collect the same figures over every state, selected or not, and become the
            ' fallback when no state is selected.
            Dim allSelectedContourNumLevels(XMLn) As Integer
            Dim allSelectedContourDigits(XMLn) As Integer

            Dim bAtLeastOneStateIsSelected As Boolean = False

            Dim occurMaxMinValue As Double
            ' The maximum starts at Double.MinValue and the minimum at Double.MaxValue, so the
            ' first compared value replaces both.
            For v As Integer = 0 To XMLn '//Return the global max and min for all variables
                _contourMaxMin(v, 0) = Double.MinValue
                _contourMaxMin(v, 1) = Double.MaxValue

                ' 20090624, now contour num levels default to 10 for all variables
                _contourNumLevels(v) = 10
                _contourDigits(v) = -1 ' start off with -1 which will default to generic formating

                '** testing code
                allSelectedContourMaxMin(v, 0) = Double.MinValue
                allSelectedContourMaxMin(v, 1) = Double.MaxValue

                allSelectedContourNumLevels(v) = 10
                allSelectedContourDigits(v) = -1
            Next
            For s As Integer = 0 To XMLm
                theCurrentState = AllStates(s)
                If s = 0 Then
                    ' The region count comes from the first state only and sizes the layer list.
                    totalNumberOfRegions = theCurrentState.Count
                End If
                ' Each state's extremes are recalculated before VariableMax and VariableMin are
                ' read.
                theCurrentState.RecalculateMaxMin()
                For v As Integer = 0 To XMLn
                    '//Store state specific default min and max
                    _defaultMaxMin(s, v, 0) = If(theCurrentState.VariableMax IsNot Nothing AndAlso theCurrentState.VariableMax.Length > v, theCurrentState.VariableMax(v), 1.0)
                    _defaultMaxMin(s, v, 1) = If(theCurrentState.VariableMin IsNot Nothing AndAlso theCurrentState.VariableMin.Length > v, theCurrentState.VariableMin(v), 0)
                    ' Only selected states widen _contourMaxMin, so the contour range covers
                    ' selected states alone.
                    If theCurrentState.Selected Then
                        '//Compare to state specific max and if larger replace
                        occurMaxMinValue = _defaultMaxMin(s, v, 0)
                        ' After the minimum step, MakeNiceContourSettings receives the running
                        ' minimum, maximum and level count, the same slots again and the digit
                        ' slot. Comparisons for later states therefore use whatever it leaves in
                        ' those slots.
                        If occurMaxMinValue > _contourMaxMin(v, 0) Then
                            _contourMaxMin(v, 0) = occurMaxMinValue
                        End If
                        '//Compare to state specific min and if smaller replace
                        occurMaxMinValue = _defaultMaxMin(s, v, 1)
                        If occurMaxMinValue < _contourMaxMin(v, 1) Then
                            _contourMaxMin(v, 1) = occurMaxMinValue
                        End If
                        'note temp code here
                        MakeNiceContourSettings(_contourMaxMin(v, 1),
                                                _contourMaxMin(v, 0),
                                                    _contourNumLevels(v),
                                                            _contourMaxMin(v, 1),
                                                               _contourMaxMin(v, 0),
                                                                  _contourNumLevels(v),
                                                                      _contourDigits(v))
                        ' Records that _contourMaxMin came from at least one selected state, which
                        ' decides the fallback below.
                        bAtLeastOneStateIsSelected = True
                    End If

                    '**Testing Code
                    '//Compare to state specific max and if larger replace
                    occurMaxMinValue = _defaultMaxMin(s, v, 0)
                    ' Runs for every state whether selected or not, and is passed through
                    ' MakeNiceContourSettings the same way.
                    If occurMaxMinValue > allSelectedContourMaxMin(v, 0) Then
                        allSelectedContourMaxMin(v, 0) = occurMaxMinValue
                    End If
                    '//Compare to state specific min and if smaller replace
                    occurMaxMinValue = _defaultMaxMin(s, v, 1)
                    If occurMaxMinValue < allSelectedContourMaxMin(v, 1) Then
                        allSelectedContourMaxMin(v, 1) = occurMaxMinValue
                    End If
                    'note temp code here
                    MakeNiceContourSettings(allSelectedContourMaxMin(v, 1),
                                                allSelectedContourMaxMin(v, 0),
                                                    allSelectedContourNumLevels(v),
                                                            allSelectedContourMaxMin(v, 1),
                                                               allSelectedContourMaxMin(v, 0),
                                                                  allSelectedContourNumLevels(v),
                                                                      allSelectedContourDigits(v))
                Next
            Next
            ' Example: of two states, neither selected. _contourMaxMin still holds the sentinels,
            ' so the range, level and digit figures gathered over both states are copied in.
            If Not bAtLeastOneStateIsSelected Then

                For v As Integer = 0 To XMLn
                    _contourMaxMin(v, 0) = allSelectedContourMaxMin(v, 0)
                    _contourMaxMin(v, 1) = allSelectedContourMaxMin(v, 1)
                    _contourNumLevels(v) = allSelectedContourNumLevels(v)
                    _contourDigits(v) = allSelectedContourDigits(v)
                Next

            End If

            ' Every region's layer setting returns to the defaults, and earlier per-region choices
            ' are dropped.
            Call Reset_LayerInfoList(totalNumberOfRegions)

            '// now set colormaps contour levels
            If _theVariable >= 0 AndAlso _theVariable <= UBound(_contourMaxMin, 1) Then
                ' The levels and digits go to the color map only when the variable index fits the
                ' new arrays. If no "sz" or "sy" name matched and no earlier index exists,
                ' _theVariable stays -1 and the color map is left as it was.
                Call TemporarySetColorMapContourLevelsHelper(_theVariable)
                GetColorMap.Digits = _contourDigits(_theVariable)
            End If

            ' Resetting the flag ties the warning state to the newly loaded file date.
            TRNFileWriteDate = theFileWriteDate
            TRNFileWriteDateWarningGiven = False
        End Sub

        ''' <summary>
        ''' Chooses the first variable whose trimmed name matches "sz" for three-dimensional
        ''' systems, or "sy" for any other type, ignoring case. It sets the index through
        ''' VariableIndex so the setter's color map update can run. With no match the index is left
        ''' unchanged.
        ''' </summary>
        Public Sub SetDefaultVariable(ByVal systemType As GeneralDEF.SYSTEM_TYPE)
            Dim i As Integer
            For i = 0 To UBound(VariableNames)
                Select Case systemType
                    Case GeneralDEF.SYSTEM_TYPE.THREE_DIMMENSION
                        If String.Compare(Trim(VariableNames(i)), "sz", True) = 0 Then
                            Me.VariableIndex = i
                            Return
                        End If
                    Case Else
                        If String.Compare(Trim(VariableNames(i)), "sy", True) = 0 Then
                            Me.VariableIndex = i
                            Return
                        End If
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Builds one new entry per region with contour and translucency shown and alpha 0.5; zero
        ''' or fewer regions leaves the list empty.
        ''' </summary>
        Public Sub Reset_LayerInfoList(ByVal totalNumberOfRegions As Integer)
            LayerInfoList.Clear()
            For reg As Integer = 0 To totalNumberOfRegions - 1
                Dim theCurrentLayerSetting As New SVSBEMesh.LayerSettingStructures.CONTOUR
                theCurrentLayerSetting.showContour = True
                theCurrentLayerSetting.showTranslucency = True
                theCurrentLayerSetting.alphaValue = 0.5
                LayerInfoList.Add(theCurrentLayerSetting)
            Next
        End Sub

        ''' <summary>
        ''' Keeps the first region's settings as a template, or the same defaults as
        ''' Reset_LayerInfoList when the list is empty. Every region in the rebuilt list then gets
        ''' that template, so per-region differences are lost.
        ''' </summary>
        Public Sub Update_LayerInfoList(ByVal totalNumberOfRegions As Integer)
            Dim theTemplateLayerSetting As New SVSBEMesh.LayerSettingStructures.CONTOUR
            If IsNothing(LayerInfoList) OrElse LayerInfoList.Count = 0 Then
                theTemplateLayerSetting = New SVSBEMesh.LayerSettingStructures.CONTOUR
                theTemplateLayerSetting.showContour = True
                theTemplateLayerSetting.showTranslucency = True
                theTemplateLayerSetting.alphaValue = 0.5
            Else
                theTemplateLayerSetting = CType(LayerInfoList.Item(0), SVSBEMesh.LayerSettingStructures.CONTOUR)
            End If
            LayerInfoList.Clear()

            For reg As Integer = 0 To totalNumberOfRegions - 1
                LayerInfoList.Add(theTemplateLayerSetting)
            Next
        End Sub

        ''' <summary>
        ''' The new instance gets its state only through MemberCopy, which copies the arrays element
        ''' by element so the two objects do not share them.
        ''' </summary>
        Public Overloads Overrides Function Clone() As Object
            Dim kulawyContourSetting As New KulhawyContourSettings
            kulawyContourSetting.MemberCopy(Me)
            Return kulawyContourSetting
        End Function

        ''' <summary>
        ''' Copying onto itself is skipped because each block first sets the field to Nothing and
        ''' then reads the source. The base class is copied first, and the CType cast throws
        ''' InvalidCastException for any other type.
        ''' </summary>
        Public Overrides Sub MemberCopy(ByVal obj As Object)
            If Not Object.ReferenceEquals(Me, obj) Then

                '//Copy base
                MyBase.MemberCopy(obj)

                '//Derived class data
                Dim cloneObj As KulhawyContourSettings = CType(obj, KulhawyContourSettings)

                '//LayerInfoList
                LayerInfoList = Nothing
                If cloneObj.LayerInfoList IsNot Nothing Then
                    LayerInfoList = New ArrayList
                    ' Each entry is rebuilt as a new CONTOUR carrying only showContour,
                    ' showTranslucency and alphaValue.
                    For Each layerContour As SVSBEMesh.LayerSettingStructures.CONTOUR In cloneObj.LayerInfoList
                        Dim theCurrentLayerSetting As New SVSBEMesh.LayerSettingStructures.CONTOUR
                        theCurrentLayerSetting.showContour = layerContour.showContour
                        theCurrentLayerSetting.showTranslucency = layerContour.showTranslucency
                        theCurrentLayerSetting.alphaValue = layerContour.alphaValue
                        LayerInfoList.Add(theCurrentLayerSetting)
                    Next
                End If

                currentState = cloneObj.currentState


                '//VariableNames 
                VariableNames = Nothing
                If cloneObj.VariableNames IsNot Nothing Then
                    ' A new array of the source's length takes the names one by one; a Nothing
                    ' source leaves Nothing.
                    ReDim Me.VariableNames(cloneObj.VariableNames.Length - 1)
                    For index As Integer = 0 To cloneObj.VariableNames.Length - 1
                        Me.VariableNames(index) = cloneObj.VariableNames(index)
                    Next
                End If

                '//_defaultMaxMin
                _defaultMaxMin = Nothing
                If cloneObj._defaultMaxMin IsNot Nothing Then
                    ' All three dimensions are sized from the source lengths, so the copy keeps
                    ' its state, variable and max/min layout.
                    ReDim _defaultMaxMin(cloneObj._defaultMaxMin.GetLength(0) - 1, cloneObj._defaultMaxMin.GetLength(1) - 1, cloneObj._defaultMaxMin.GetLength(2) - 1)
                    For index As Integer = 0 To cloneObj._defaultMaxMin.GetLength(0) - 1
                        For index2 As Integer = 0 To cloneObj._defaultMaxMin.GetLength(1) - 1
                            For index3 As Integer = 0 To cloneObj._defaultMaxMin.GetLength(2) - 1
                                Me._defaultMaxMin(index, index2, index3) = cloneObj._defaultMaxMin(index, index2, index3)
                            Next
                        Next
                    Next
                End If

                '//_contourMaxMin
                _contourMaxMin = Nothing
                If cloneObj._contourMaxMin IsNot Nothing Then
                    ReDim _contourMaxMin(cloneObj._contourMaxMin.GetLength(0) - 1, cloneObj._contourMaxMin.GetLength(1) - 1)
                    For index As Integer = 0 To cloneObj._contourMaxMin.GetLength(0) - 1
                        For index2 As Integer = 0 To cloneObj._contourMaxMin.GetLength(1) - 1
                            Me._contourMaxMin(index, index2) = cloneObj._contourMaxMin(index, index2)
                        Next
                    Next
                End If

                '//_contourNumLevels
                _contourNumLevels = Nothing
                If cloneObj._contourNumLevels IsNot Nothing Then
                    ReDim _contourNumLevels(cloneObj._contourNumLevels.Length - 1)
                    For index As Integer = 0 To cloneObj._contourNumLevels.Length - 1
                        Me._contourNumLevels(index) = cloneObj._contourNumLevels(index)
                    Next
                End If

                '//_contourDigits
                _contourDigits = Nothing
                If cloneObj._contourDigits IsNot Nothing Then
                    ReDim _contourDigits(cloneObj._contourDigits.Length - 1)
                    For index As Integer = 0 To cloneObj._contourDigits.Length - 1
                        Me._contourDigits(index) = cloneObj._contourDigits(index)
                    Next
                End If

                ' The value goes straight into the backing field, so the VariableIndex setter's
                ' color map update does not run during the copy.
                _theVariable = cloneObj._theVariable
                Me.XMLm = cloneObj.XMLm
                Me.XMLn = cloneObj.XMLn
                Me.ShowLegend = cloneObj.ShowLegend
                Me.TRNFileWriteDate = cloneObj.TRNFileWriteDate
                Me.TRNFileWriteDateWarningGiven = cloneObj.TRNFileWriteDateWarningGiven
            End If
        End Sub

        ''' <summary>
        ''' Stores the one-based state number without a bounds check; a bad value fails only when
        ''' GetDefaultMaxMin reads it.
        ''' </summary>
        Public Sub SetState(ByVal theState As Integer)
            currentState = theState
        End Sub

        Public Function GetContourVariableName() As String
            ' Needs a valid variable index; with the initial -1, indexing the array throws.
            Return VariableNames(_theVariable)
        End Function


        Public ReadOnly Property GetDefaultMaxMin() As Double()
            Get
                ' Returns {maximum, minimum} for the current state and variable. For example,
                ' currentState 2 reads row 1.
                Return New Double() {_defaultMaxMin(currentState - 1, _theVariable, 0), _defaultMaxMin(currentState - 1, _theVariable, 1)}
            End Get
        End Property

        Public ReadOnly Property MaxValue() As Double
            Get
                ' Slot 0 of the selected variable's row is the contour maximum; MinValue reads
                ' slot 1.
                Return _contourMaxMin(_theVariable, 0)
            End Get
        End Property

        Public ReadOnly Property MinValue() As Double
            Get
                Return _contourMaxMin(_theVariable, 1)
            End Get
        End Property

        ''' <summary>
        ''' The minimum and maximum go to slots 1 and 0, and the levels are rebuilt at once. For
        ''' example, 0 to 90 with 10 levels gives steps of 10.
        ''' </summary>
        Public Sub SetRange(ByVal minimum As Double, ByVal maximum As Double)
            _contourMaxMin(_theVariable, 0) = maximum
            _contourMaxMin(_theVariable, 1) = minimum
            Call TemporarySetColorMapContourLevelsHelper(_theVariable)
        End Sub

        Public Property VariableIndex() As Integer
            Get
                Return _theVariable
            End Get
            Set(ByVal value As Integer)
                ' The new index is stored even when the arrays do not exist yet. The color map
                ' levels and digits are updated only when the index fits _contourNumLevels.
                _theVariable = value 'The variable should be set before the level maxMin are set.
                If _contourMaxMin IsNot Nothing AndAlso _contourNumLevels IsNot Nothing AndAlso _theVariable >= 0 AndAlso _theVariable <= UBound(_contourNumLevels, 1) Then
                    Call TemporarySetColorMapContourLevelsHelper(_theVariable)

                    If _contourDigits IsNot Nothing Then
                        GetColorMap.Digits = _contourDigits(_theVariable)
                    End If
                End If
            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()> Public Property NumContourLevels() As Integer
            Get
                ' Created on first use with 10 levels for each variable name, so reading works
                ' before Initialize once VariableNames is set.
                If _contourNumLevels Is Nothing Then
                    ReDim _contourNumLevels(UBound(VariableNames))

                    For i As Integer = 0 To UBound(VariableNames)
                        _contourNumLevels(i) = 10 '// 20090624, now contour num levels default to 10 for all variables
                    Next i
                End If

                Return _contourNumLevels(_theVariable)
            End Get
            Set(ByVal value As Integer) 'can only be set after state is set
                If _contourNumLevels Is Nothing Then
                    ReDim _contourNumLevels(UBound(VariableNames))

                    For i As Integer = 0 To UBound(VariableNames)
                        _contourNumLevels(i) = 10 '// 20090624, now contour num levels default to 10 for all variables
                    Next i
                End If

                ' Setting a count also rebuilds the color map levels for the selected variable
                ' from its current range.
                _contourNumLevels(_theVariable) = value
                'the current selected variable index is reset with the value
                'when num contour levels is set, make a temporary set of contour levels for coloring using _theState and _theVariable
                Call TemporarySetColorMapContourLevelsHelper(_theVariable)

            End Set
        End Property

        <System.Xml.Serialization.XmlIgnore()> Public Property ContourDigits() As Integer
            Get
                ' Created on first use with -1 for every variable. The setter only stores the
                ' value; GetColorMap.Digits picks it up later through VariableIndex, Initialize or
                ' the XMLNumLevels setter.
                If _contourDigits Is Nothing Then
                    ReDim _contourDigits(UBound(VariableNames))

                    For i As Integer = 0 To UBound(VariableNames)
                        _contourDigits(i) = -1 ' default will be -1
                    Next i
                End If
                Return _contourDigits(_theVariable)
            End Get
            Set(ByVal value As Integer) 'can only be set after state is set
                If _contourDigits Is Nothing Then
                    ReDim _contourDigits(UBound(VariableNames))

                    For i As Integer = 0 To UBound(VariableNames)
                        _contourDigits(i) = -1 ' default will be -1
                    Next i
                End If

                _contourDigits(_theVariable) = value
            End Set
        End Property

        ''' <summary>
        ''' As the default property, settings(v) returns the contour maximum of variable v without
        ''' changing the selected variable.
        ''' </summary>
        Default Public ReadOnly Property TheMaxValue(ByVal theVarIndex As Integer) As Double
            Get
                Return _contourMaxMin(theVarIndex, 0)
            End Get
        End Property

        Public ReadOnly Property TheMinValue(ByVal theVarIndex As Integer) As Double
            Get
                Return _contourMaxMin(theVarIndex, 1)
            End Get
        End Property

        ''' <summary>
        ''' Flattened in state, variable, max/min order at position s*(XMLn+1)*2 + v*2 + loc. For
        ''' example, with XMLn = 2, the minimum of state 1, variable 2 sits at 6 + 4 + 1 = 11.
        ''' </summary>
        <System.Xml.Serialization.XmlArray("Default_MaxMin_List"), System.Xml.Serialization.XmlArrayItem("D")> _
        Public Property XMLDefaultMaxMin() As Double()
            Get
                ' Until the default ranges have been built, the getter returns Nothing and no
                ' defaults are saved.
                If _defaultMaxMin IsNot Nothing Then
                    ' The upper bound equals the element count, so the array holds one more
                    ' element than is filled; the last one stays 0 and the setter never reads it.
                    Dim xml((XMLm + 1) * (XMLn + 1) * 2) As Double
                    Dim s, v, loc As Integer
                    For s = 0 To XMLm
                        For v = 0 To XMLn
                            For loc = 0 To 1
                                xml(s * (XMLn + 1) * 2 + v * 2 + loc) = _defaultMaxMin(s, v, loc)
                            Next loc
                        Next v
                    Next s
                    Return xml
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Double())
                ' XMLm and XMLn must hold their saved values before this runs, since they size the
                ' array and set the read positions.
                ReDim _defaultMaxMin(XMLm, XMLn, 1) 'make sure that XMLm and XMLn are already set
                Dim s, v, loc As Integer
                For s = 0 To XMLm
                    For v = 0 To XMLn
                        For loc = 0 To 1
                            _defaultMaxMin(s, v, loc) = value(s * (XMLn + 1) * 2 + v * 2 + loc)
                        Next loc
                    Next v
                Next s
            End Set
        End Property

        <System.Xml.Serialization.XmlArray("Level_MaxMin_List"), System.Xml.Serialization.XmlArrayItem("Level_MaxMin")> _
        Public Property XMLLevelMaxMin() As Double()
            Get
                If _contourMaxMin IsNot Nothing Then
                    ' The rows are stored first, then one unused element, then the upper bound of
                    ' the second dimension and, last, the upper bound of the first. For 3
                    ' variables this gives 9 elements: six values, index 6 unused, index 7 = 1 and
                    ' index 8 = 2.
                    Dim _XMLLevelMaxMin(((UBound(_contourMaxMin, 1) + 1) * (UBound(_contourMaxMin, 2) + 1) + 2)) As Double
                    Dim i, j As Integer
                    For i = 0 To UBound(_contourMaxMin, 1)
                        For j = 0 To UBound(_contourMaxMin, 2)
                            _XMLLevelMaxMin(i * (UBound(_contourMaxMin, 2) + 1) + j) = _contourMaxMin(i, j)
                        Next j
                    Next i
                    _XMLLevelMaxMin(UBound(_XMLLevelMaxMin, 1)) = UBound(_contourMaxMin, 1)
                    _XMLLevelMaxMin(UBound(_XMLLevelMaxMin, 1) - 1) = UBound(_contourMaxMin, 2)
                    Return _XMLLevelMaxMin
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As Double())
                Dim i, j As Integer
                Dim i1, i2 As Integer
                ' Both dimensions are read back from the last two elements, so the array keeps its
                ' own shape regardless of XMLm and XMLn.
                i1 = CInt(value(UBound(value, 1)))
                i2 = CInt(value(UBound(value, 1) - 1))
                ReDim _contourMaxMin(i1, i2)
                For i = 0 To i1
                    For j = 0 To i2
                        _contourMaxMin(i, j) = value(i * (i2 + 1) + j)
                    Next j
                Next i
                ' The levels are refreshed only when the level counts are already loaded and the
                ' selected variable fits them.
                If _contourMaxMin IsNot Nothing AndAlso _contourNumLevels IsNot Nothing AndAlso _theVariable >= 0 AndAlso _theVariable <= UBound(_contourNumLevels, 1) Then
                    Call TemporarySetColorMapContourLevelsHelper(_theVariable)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The per-variable level counts are saved as one string through the SVCommon conversion
        ''' helpers.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("Num_Levels_List")> Public Property XMLNumLevels() As String
            Get
                Return SVCommon.Utilities.Conversion.Array1DToString(_contourNumLevels, -1)
            End Get
            Set(ByVal value As String)
                _contourNumLevels = SVCommon.Utilities.Conversion.StringToArray1D_Integer(value)
                'here numcontour levels is a general variable (not related to variable index)
                'make temporary colormap levels or call back to the setcontourlevel method
                If _contourMaxMin IsNot Nothing AndAlso _contourNumLevels IsNot Nothing AndAlso _theVariable >= 0 AndAlso _theVariable <= UBound(_contourNumLevels, 1) Then
                    Call TemporarySetColorMapContourLevelsHelper(_theVariable)
                End If
                If _contourDigits IsNot Nothing AndAlso _theVariable >= 0 AndAlso _theVariable <= UBound(_contourDigits, 1) Then
                    GetColorMap.Digits = _contourDigits(_theVariable)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Loading digits only replaces the array; the color map picks them up at the next
        ''' variable, level-count or Initialize update.
        ''' </summary>
        <System.Xml.Serialization.XmlElement("Num_Digits_List")> Public Property XMLDigits() As String
            Get
                Return SVCommon.Utilities.Conversion.Array1DToString(_contourDigits, -1)
            End Get
            Set(ByVal value As String)
                _contourDigits = SVCommon.Utilities.Conversion.StringToArray1D_Integer(value)
            End Set
        End Property

        '//==================Private of Internal Member============================================
        ''' <summary>
        ''' call this only at initialization and when a variable is selected
        ''' </summary>
        ''' <remarks></remarks>
        ''' 
        Private Sub TemporarySetColorMapContourLevelsHelper(ByVal variableIndex As Integer)
            ' Builds _contourNumLevels evenly spaced values from the variable's minimum up to its
            ' maximum, both included. For example, a minimum of 0, a maximum of 90 and 10 levels
            ' give 0, 10, ..., 90; zero levels gives an empty array.
            Dim v(_contourNumLevels(variableIndex) - 1) As Double
            Dim i As Integer
            For i = 0 To v.Length - 1
                v(i) = _contourMaxMin(variableIndex, 1) + i * (_contourMaxMin(variableIndex, 0) - _contourMaxMin(variableIndex, 1)) / (v.Length - 1)
            Next
            ' The result goes to the inherited color map through SetColorMapContourLevels.
            SetColorMapContourLevels(v)
        End Sub

    End Class

End Namespace
