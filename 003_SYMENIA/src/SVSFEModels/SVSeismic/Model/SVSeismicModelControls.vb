' Holds serializable settings and data for a time-history analysis: project details,
' time-integration parameters, time-step settings, trigonometric dynamic loads, force multipliers
' and sampled motions. TalbeNoettings gathers them and creates each part in its constructor. The
' helper classes map enum values to display strings and return an empty string for any value they
' do not list. SVSeismicDynamicLoadHelper.CalcLoadValues fills a load's parallel time and load
' lists by sampling a sine or cosine, and ReCalcPeakValue reads those samples afterwards.
' SVSeismicForce receives time/value pairs through AddDataRange, and only CalcPeakAndDuring
' derives its peak and duration from them, so that call must come after the data.
' SVSeismicLoadOutput writes its four load lists to an indented XML file.
Namespace SVSFEModels.SVSeismic.Model
<Serializable>
Public Class SVSeismicAnalysisControls
    ''' <summary>
    ''' The Double defaults below serve twice: they initialise the fields, and the validating
    ''' setters fall back to them when a value is rejected.
    ''' </summary>
    Const DefaultAnalysisMethod As SEISMIC_ANALYSIS_METHOD = SEISMIC_ANALYSIS_METHOD.HHT_ALPHA
    Const DefaultNewmarkDelta As Double = 0.5
    Const DefaultNewmarkAlfa As Double = 0.25
    Const DefaultWilsonCita As Double = 1.4
    Const DefaultDampingRatio As Double = 0.01
    Const DefaultMinF As Double = 0.5
    Const DefaultMaxF As Double = 1.0
    Const DefaultHHTa As Double = 0.05

    ''' <summary>
    ''' A new instance starts with HHT_ALPHA, which matches DefaultAnalysisMethod.
    ''' </summary>
    Private _analysisMethod As SEISMIC_ANALYSIS_METHOD = SEISMIC_ANALYSIS_METHOD.HHT_ALPHA

    Private _Newmark_Delta As Double = DefaultNewmarkDelta
    Private _Newmark_Alfa As Double = DefaultNewmarkAlfa
    Private _Wilson_Cita As Double = DefaultWilsonCita
    Private _DampingRatio As Double = DefaultDampingRatio
    Private _MinFrequency As Double = DefaultMinF
    Private _MaxFrequency As Double = DefaultMaxF
    Private _HHTAlpha As Double = DefaultHHTa

#Region "Properties"
    Public Property AnalysisMethod() As SEISMIC_ANALYSIS_METHOD
        Get
            Return _analysisMethod
        End Get
        Set(ByVal Value As SEISMIC_ANALYSIS_METHOD)
            _analysisMethod = Value
        End Set
    End Property

    ''' <summary>
    ''' When SYMENIAUtilities.Validator.IsValidDouble rejects a value, the setter raises no error
    ''' and stores 0.5 instead. A caller that reads the property back after setting it can therefore
    ''' see a different number from the one it passed.
    ''' </summary>
    Public Property NewmarkDelta() As Double
        Get
            Return _Newmark_Delta
        End Get
        Set(ByVal Value As Double)
            If SYMENIAUtilities.Validator.IsValidDouble(Value) Then
                _Newmark_Delta = Value
            Else
                _Newmark_Delta = DefaultNewmarkDelta
            End If

        End Set
    End Property
    ''' <summary>
    ''' Uses the same fallback rule as NewmarkDelta: a value the validator rejects becomes 0.25.
    ''' </summary>
    Public Property NewmarkAlfa() As Double
        Get
            Return _Newmark_Alfa
        End Get
        Set(ByVal Value As Double)
            If SYMENIAUtilities.Validator.IsValidDouble(Value) Then
                _Newmark_Alfa = Value
            Else
                _Newmark_Alfa = DefaultNewmarkAlfa
            End If

        End Set
    End Property
    ''' <summary>
    ''' Only the validator's test applies here, with no range check added on top. A rejected value
    ''' becomes 0.01.
    ''' </summary>
    Public Property DampingRatio() As Double
        Get
            Return _DampingRatio
        End Get
        Set(ByVal Value As Double)
            If SYMENIAUtilities.Validator.IsValidDouble(Value) Then
                _DampingRatio = Value
            Else
                _DampingRatio = DefaultDampingRatio
            End If

        End Set
    End Property
    ''' <summary>
    ''' MinFrequency and MaxFrequency are validated separately. Nothing here keeps MinFrequency
    ''' below MaxFrequency, so the pair must be checked wherever both are used.
    ''' </summary>
    Public Property MinFrequency() As Double
        Get
            Return _MinFrequency
        End Get
        Set(ByVal Value As Double)
            If SYMENIAUtilities.Validator.IsValidDouble(Value) Then
                _MinFrequency = Value
            Else
                _MinFrequency = DefaultMinF
            End If

        End Set
    End Property
    ''' <summary>
    ''' A rejected value becomes 1.0, whatever MinFrequency currently holds.
    ''' </summary>
    Public Property MaxFrequency() As Double
        Get
            Return _MaxFrequency
        End Get
        Set(ByVal Value As Double)
            If SYMENIAUtilities.Validator.IsValidDouble(Value) Then
                _MaxFrequency = Value
            Else
                _MaxFrequency = DefaultMaxF
            End If

        End Set
    End Property

    ''' <summary>
    ''' Unlike the other Double settings in this class, the value is stored as given and does not
    ''' pass through the validator.
    ''' </summary>
    Public Property HHTAlpha() As Double
        Get
            Return _HHTAlpha
        End Get
        Set(ByVal Value As Double)
            _HHTAlpha = Value
        End Set
    End Property


#End Region

End Class

''' <summary>
''' Descriptive project data, all stored as given without checks.
''' </summary>
<Serializable>
Public Class SVSeismicProjectControls

    Const DefaultProjectType As SEISMIC_PROJECT_TYPE = SEISMIC_PROJECT_TYPE.SEISMIC2D
    Private _projectType As SEISMIC_PROJECT_TYPE = SEISMIC_PROJECT_TYPE.SEISMIC2D
    Private _projectName As String = ""
    Private _projectPath As String = ""
    Private _projectDescription As String = ""
    ''' <summary>
    ''' Defaults to the local date and time at which the instance was constructed.
    ''' </summary>
    Private _projectDate As Date = Date.Now

#Region "Properties"

    ''' <summary>
    ''' GetProjectTypeName turns this value into its display text.
    ''' </summary>
    Public Property ProjectType() As SEISMIC_PROJECT_TYPE
        Get
            Return _projectType
        End Get
        Set(ByVal Value As SEISMIC_PROJECT_TYPE)
            _projectType = Value
        End Set
    End Property

    Public Property ProjectName() As String
        Get
            Return _projectName
        End Get
        Set(ByVal Value As String)
            _projectName = Value
        End Set
    End Property
    Public Property ProjectPath() As String
        Get
            Return _projectPath
        End Get
        Set(ByVal Value As String)
            _projectPath = Value
        End Set
    End Property
    Public Property ProjectDescription() As String
        Get
            Return _projectDescription
        End Get
        Set(ByVal Value As String)
            _projectDescription = Value
        End Set
    End Property

    Public Property ProjectDate() As Date
        Get
            Return _projectDate
        End Get
        Set(ByVal Value As Date)
            _projectDate = Value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Time-step settings. The scalar properties and the TimeSteps list are stored independently; for
''' example, setting NumOfSteps does not resize TimeSteps.
''' </summary>
<Serializable>
Public Class SVSeismicTimeStepControls
    Private _enableTimeStep As Boolean = False
    Private _enableConstantStepIncrement As Boolean = False
    Private _StepIncrement As Double = 0.0
    Private _StartTime As Double = 0.0
    Private _NumOfSteps As Integer = 0
    ''' <summary>
    ''' This field has no initializer and the class has no constructor, so TimeSteps returns Nothing
    ''' until a list is assigned. Callers must assign or test it before they add entries.
    ''' </summary>
    Private _TimeStepList As List(Of SVSeismicTimeStep)

#Region "Properties"
    Public Property TimeSteps() As List(Of SVSeismicTimeStep)
        Get
            Return _TimeStepList
        End Get
        Set(ByVal Value As List(Of SVSeismicTimeStep))
            _TimeStepList = Value
        End Set
    End Property
    Public Property EnableTimeStep() As Boolean
        Get
            Return _enableTimeStep
        End Get
        Set(ByVal Value As Boolean)
            _enableTimeStep = Value
        End Set
    End Property
    Public Property EnableConstantStepIncrement() As Boolean
        Get
            Return _enableConstantStepIncrement
        End Get
        Set(ByVal Value As Boolean)
            _enableConstantStepIncrement = Value
        End Set
    End Property
    Public Property StepIncrement() As Double
        Get
            Return _StepIncrement
        End Get
        Set(ByVal Value As Double)
            _StepIncrement = Value
        End Set
    End Property
    Public Property StartTime() As Double
        Get
            Return _StartTime
        End Get
        Set(ByVal Value As Double)
            _StartTime = Value
        End Set
    End Property
    Public Property NumOfSteps() As Integer
        Get
            Return _NumOfSteps
        End Get
        Set(ByVal Value As Integer)
            _NumOfSteps = Value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' One time-step entry exposed as public fields, each defaulting to zero.
''' </summary>
<Serializable>
Public Class SVSeismicTimeStep
    Public StepNumber As Integer = 0
    Public Time As Double = 0.0
    Public Time_Increment As Double = 0.0
    Public Sub New()

    End Sub
End Class

''' <summary>
''' Aggregates every seismic input in one serializable object. The constructor creates all the
''' controls and lists, so a new instance never returns Nothing from them.
''' </summary>
<Serializable>
Public Class TalbeNoettings
    Private _symeniaSeismicProjectControls As SVSeismicProjectControls
    Private _symeniaSeismicAnalysisControls As SVSeismicAnalysisControls
    Private _symeniaSeismicTimeStepControls As SVSeismicTimeStepControls
    Private _symeniaSeismicLoadList As List(Of SVSeismicDynamicLoad)
    Private _symeniaSeismicMultiplierList As List(Of SVSeismicForceMultiplier)
    Private _symeniaSeismicForceList As List(Of SVSeismicForce)
    Private _MainTimeStep As List(Of Double)
    ''' <summary>
    ''' Starts at 1 while MainTimeSteps starts empty. The count is stored separately and does not
    ''' follow the list's length.
    ''' </summary>
    Private _TimeStepCount As Integer = 1

    Private _LineLoadList As List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad)
    Private _DistributedLoadList As List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad)
    ''' <summary>
    ''' Both stroke formats are created by field initializers rather than in the constructor.
    ''' </summary>
    Private _PointLoadsFormat As New SYMENIA.SVSCAD.CADDEF.LINE_STROKE()
    Private _distLoadsFormat As New SYMENIA.SVSCAD.CADDEF.LINE_STROKE

    Private _RelativeMotionIndexX As Integer = 0
    Private _RelativeMotionIndexY As Integer = 0
    Private _RelativeMotionIndexZ As Integer = 0

    ''' <summary>
    ''' The setters below accept Nothing without a check, so these non-null starting values only
    ''' hold until a caller replaces them.
    ''' </summary>
    Public Sub New()
        _symeniaSeismicProjectControls = New SVSeismicProjectControls
        _symeniaSeismicAnalysisControls = New SVSeismicAnalysisControls()
        _symeniaSeismicTimeStepControls = New SVSeismicTimeStepControls()
        _symeniaSeismicLoadList = New List(Of SVSeismicDynamicLoad)
        _symeniaSeismicMultiplierList = New List(Of SVSeismicForceMultiplier)
        _symeniaSeismicForceList = New List(Of SVSeismicForce)
        _MainTimeStep = New List(Of Double)
        _LineLoadList = New List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad)
        _DistributedLoadList = New List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad)
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Each getter returns the held object itself, so changes made through the returned reference
    ''' change this instance's state.
    ''' </summary>
    Public Property SeismicProjectControls() As SVSeismicProjectControls
        Get
            Return _symeniaSeismicProjectControls
        End Get
        Set(ByVal value As SVSeismicProjectControls)
            _symeniaSeismicProjectControls = value
        End Set
    End Property
    Public Property SeismicAnalysisControls() As SVSeismicAnalysisControls
        Get
            Return _symeniaSeismicAnalysisControls
        End Get
        Set(ByVal value As SVSeismicAnalysisControls)
            _symeniaSeismicAnalysisControls = value
        End Set
    End Property
    Public Property SeismicTimeStepControls() As SVSeismicTimeStepControls
        Get
            Return _symeniaSeismicTimeStepControls
        End Get
        Set(ByVal value As SVSeismicTimeStepControls)
            _symeniaSeismicTimeStepControls = value
        End Set
    End Property
    Public Property SeismicLoadList() As List(Of SVSeismicDynamicLoad)
        Get
            Return _symeniaSeismicLoadList
        End Get
        Set(ByVal value As List(Of SVSeismicDynamicLoad))
            _symeniaSeismicLoadList = value
        End Set
    End Property

    Public Property SeismicForceList() As List(Of SVSeismicForce)
        Get
            Return _symeniaSeismicForceList
        End Get
        Set(ByVal value As List(Of SVSeismicForce))
            _symeniaSeismicForceList = value
        End Set
    End Property
    Public Property MainTimeSteps() As List(Of Double)
        Get
            Return _MainTimeStep
        End Get
        Set(ByVal value As List(Of Double))
            _MainTimeStep = value
        End Set
    End Property

    Public Property LineLoadList() As List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad)
        Get
            Return _LineLoadList
        End Get
        Set(ByVal Value As List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad))
            _LineLoadList = Value
        End Set
    End Property
    Public Property DistributedLoadList() As List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad)
        Get
            Return _DistributedLoadList
        End Get
        Set(ByVal Value As List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad))
            _DistributedLoadList = Value
        End Set
    End Property

    Public Property PointLoadsFormat() As SYMENIA.SVSCAD.CADDEF.LINE_STROKE
        Get
            Return _PointLoadsFormat
        End Get
        Set(ByVal Value As SYMENIA.SVSCAD.CADDEF.LINE_STROKE)
            _PointLoadsFormat = Value
        End Set
    End Property

    Public Property DistLoadsFormat() As SYMENIA.SVSCAD.CADDEF.LINE_STROKE
        Get
            Return _distLoadsFormat
        End Get
        Set(ByVal Value As SYMENIA.SVSCAD.CADDEF.LINE_STROKE)
            _distLoadsFormat = Value
        End Set

    End Property

    Public Property SeismicMultiplierList() As List(Of SVSeismicForceMultiplier)
        Get
            Return _symeniaSeismicMultiplierList
        End Get
        Set(ByVal value As List(Of SVSeismicForceMultiplier))
            _symeniaSeismicMultiplierList = value
        End Set
    End Property

    Public Property TimeStepCount() As Integer
        Get
            Return _TimeStepCount
        End Get
        Set(ByVal Value As Integer)
            _TimeStepCount = Value
        End Set
    End Property

    Public Property RelativeMotionIndexX() As Integer
        Get
            Return _RelativeMotionIndexX
        End Get
        Set(ByVal Value As Integer)
            _RelativeMotionIndexX = Value
        End Set
    End Property

    Public Property RelativeMotionIndexY() As Integer
        Get
            Return _RelativeMotionIndexY
        End Get
        Set(ByVal Value As Integer)
            _RelativeMotionIndexY = Value
        End Set
    End Property


    Public Property RelativeMotionIndexZ() As Integer
        Get
            Return _RelativeMotionIndexZ
        End Get
        Set(ByVal Value As Integer)
            _RelativeMotionIndexZ = Value
        End Set
    End Property


#End Region

End Class


''' <summary>
''' Holds only Shared lookups; the empty instance constructor adds nothing.
''' </summary>
Public Class SVSeismicControlSettingHelper

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Any value outside the two listed cases, such as an integer cast to the enum, falls through
    ''' to the empty string.
    ''' </summary>
    Public Shared Function GetProjectTypeName(aType As SEISMIC_PROJECT_TYPE) As String

        Select Case aType
            Case SEISMIC_PROJECT_TYPE.SEISMIC2D
                Return "Dynamics 2D"

            Case SEISMIC_PROJECT_TYPE.SEISMIC3D
                Return "Dynamics 3D"

        End Select

        Return ""
    End Function


    ''' <summary>
    ''' Each of the four listed methods gets its own label, including "None" for NONE. An unlisted
    ''' value returns an empty string.
    ''' </summary>
    Public Shared Function GetAnalysisMethodName(aType As SEISMIC_ANALYSIS_METHOD) As String
        Select Case aType

            Case SEISMIC_ANALYSIS_METHOD.NONE
                Return "None"

            Case SEISMIC_ANALYSIS_METHOD.NEWMARK
                Return "Newmark"

            Case SEISMIC_ANALYSIS_METHOD.WILSON
                Return "Wilson"

            Case SEISMIC_ANALYSIS_METHOD.HHT_ALPHA
                Return "HHT"

        End Select
        Return ""
    End Function

End Class


#Region "Dynamic Load"
''' <summary>
''' One trigonometric dynamic load. CalcLoadValues samples it into TimeList and LoadList.
''' </summary>
<Serializable>
Public Class SVSeismicDynamicLoad

#Region "Dynamic Load: Properties Definition"
    Private _Trigonometric_Function As SEISMIC_DYNAMIC_LOAD_FUNCTION = SEISMIC_DYNAMIC_LOAD_FUNCTION.SIN
    Private _Amplitude As Double = 0.0
    Private _Frequency As Double = 0.0
    Private _Function_Duration As Double = 0.0
    Private _Time_increment As Double = 0.0
    Private _Peak_Value As Double = 0.0
    Private _Duration As Double = 0.0
    Private _Load_Type As SEISMIC_DYNAMIC_LOAD_TYPE = SEISMIC_DYNAMIC_LOAD_TYPE.BODY_FORCE
    Private _Load_Unit As String = ""
    ''' <summary>
    ''' _TimeList and _LoadList are parallel: CalcLoadValues adds one entry to each per sample, so
    ''' index i in one list pairs with index i in the other.
    ''' </summary>
    Private _TimeList As List(Of Double)
    Private _LoadList As List(Of Double)
    Private _Name As String = ""
    Private _X As Double = 0.0
    Private _Y As Double = 0.0
    Private _Z As Double = 0.0
    ''' <summary>
    ''' Starts disabled, whereas SVSeismicForceMultiplier and SVSeismicForce start enabled.
    ''' </summary>
    Private _Enable As Boolean = False
    <Serializable>
    Enum SEISMIC_DYNAMIC_LOAD_FUNCTION
        'All dynamic load function type has a unit of seconds
        SIN = 0
        COS
    End Enum
    <Serializable>
    Enum SEISMIC_DYNAMIC_LOAD_TYPE
        BODY_FORCE = 0
        FORCE
        DISPLACEMENT
    End Enum
#End Region

    ''' <summary>
    ''' Public field that starts at -1.
    ''' </summary>
    Public Index As Integer = -1
    ''' <summary>
    ''' The fields have no initializers, so on a fresh instance both tests pass and each list is
    ''' created empty.
    ''' </summary>
    Public Sub New()
        If _TimeList Is Nothing Then
            _TimeList = New List(Of Double)
        End If
        If _LoadList Is Nothing Then
            _LoadList = New List(Of Double)
        End If
    End Sub

    ''' <summary>
    ''' Returns the largest signed sample, not the largest magnitude. For LoadList {-3, 1, 2} it
    ''' returns 2, while SVSeismicForce.CalcPeakAndDuring would give 3 for the same values. The
    ''' result is not stored in Peak_Value, so the caller must assign it. A missing or empty
    ''' LoadList gives 0.0.
    ''' </summary>
    Public Function ReCalcPeakValue() As Double
        If LoadList Is Nothing OrElse LoadList.Count = 0 Then
            Return 0.0
        End If
        Dim aList As List(Of Double)
        aList = New List(Of Double)
        ' Sorting a copy keeps LoadList in time order and therefore still aligned with TimeList.
        aList.AddRange(LoadList)
        aList.Sort()
        Return aList(aList.Count - 1)
    End Function

#Region "Dynamic Load: Properties Implement"
    Public Property Trigonometric_Function() As SEISMIC_DYNAMIC_LOAD_FUNCTION
        Get
            Return _Trigonometric_Function
        End Get
        Set(ByVal value As SEISMIC_DYNAMIC_LOAD_FUNCTION)
            _Trigonometric_Function = value
        End Set
    End Property
    Public Property Load_Type() As SEISMIC_DYNAMIC_LOAD_TYPE
        Get
            Return _Load_Type
        End Get
        Set(ByVal value As SEISMIC_DYNAMIC_LOAD_TYPE)
            _Load_Type = value
        End Set
    End Property

    Public Property Amplitude() As Double
        Get
            Return _Amplitude
        End Get
        Set(ByVal value As Double)
            _Amplitude = value
        End Set
    End Property
    Public Property Frequency() As Double
        Get
            Return _Frequency
        End Get
        Set(ByVal Value As Double)
            _Frequency = Value
        End Set
    End Property
    Public Property Function_Duration() As Double
        Get
            Return _Function_Duration
        End Get
        Set(ByVal Value As Double)
            _Function_Duration = Value
        End Set
    End Property
    Public Property Time_increment() As Double
        Get
            Return _Time_increment
        End Get
        Set(ByVal Value As Double)
            _Time_increment = Value
        End Set
    End Property

    ''' <summary>
    ''' A stored value that is not refreshed when LoadList changes.
    ''' </summary>
    Public Property Peak_Value() As Double
        Get
            Return _Peak_Value
        End Get
        Set(ByVal Value As Double)
            _Peak_Value = Value
        End Set
    End Property
    Public Property Duration() As Double
        Get
            Return _Duration
        End Get
        Set(ByVal Value As Double)
            _Duration = Value
        End Set
    End Property
    Public Property Load_Unit() As String
        Get
            Return _Load_Unit
        End Get
        Set(ByVal Value As String)
            _Load_Unit = Value
        End Set
    End Property

    ''' <summary>
    ''' The setters do not compare lengths, so a caller can install a TimeList and a LoadList that
    ''' no longer pair up.
    ''' </summary>
    Public Property TimeList() As List(Of Double)
        Get
            Return _TimeList
        End Get
        Set(ByVal Value As List(Of Double))
            _TimeList = Value
        End Set
    End Property
    Public Property LoadList() As List(Of Double)
        Get
            Return _LoadList
        End Get
        Set(ByVal Value As List(Of Double))
            _LoadList = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property X() As Double
        Get
            Return _X
        End Get
        Set(ByVal Value As Double)
            _X = Value
        End Set
    End Property

    Public Property Y() As Double
        Get
            Return _Y
        End Get
        Set(ByVal Value As Double)
            _Y = Value
        End Set
    End Property

    Public Property Z() As Double
        Get
            Return _Z
        End Get
        Set(ByVal Value As Double)
            _Z = Value
        End Set
    End Property

    Public Property Enable() As Boolean
        Get
            Return _Enable
        End Get
        Set(ByVal value As Boolean)
            _Enable = value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Shared lookups and sampling for SVSeismicDynamicLoad.
''' </summary>
Public Class SVSeismicDynamicLoadHelper

    Public Sub New()

    End Sub
    ''' <summary>
    ''' An unlisted value returns an empty string.
    ''' </summary>
    Public Shared Function GetTrigonometricFunctionName(f As SVSeismicDynamicLoad.SEISMIC_DYNAMIC_LOAD_FUNCTION) As String
        Select Case f
            Case SVSeismicDynamicLoad.SEISMIC_DYNAMIC_LOAD_FUNCTION.SIN
                Return "SIN"

            Case SVSeismicDynamicLoad.SEISMIC_DYNAMIC_LOAD_FUNCTION.COS
                Return "COS"

        End Select
        Return ""
    End Function
    ''' <summary>
    ''' An unlisted value returns an empty string.
    ''' </summary>
    Public Shared Function GetLoadTypeName(f As SVSeismicDynamicLoad.SEISMIC_DYNAMIC_LOAD_TYPE) As String
        Select Case f

            Case SVSeismicDynamicLoad.SEISMIC_DYNAMIC_LOAD_TYPE.BODY_FORCE
                Return "Body Force"

            Case SVSeismicDynamicLoad.SEISMIC_DYNAMIC_LOAD_TYPE.FORCE
                Return "Force"

            Case SVSeismicDynamicLoad.SEISMIC_DYNAMIC_LOAD_TYPE.DISPLACEMENT
                Return "Displacement"

        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Returns False and leaves both lists untouched when the load is Nothing or any of amplitude,
    ''' duration, frequency or increment is zero or negative. Otherwise it replaces both lists with
    ''' fresh samples.
    ''' </summary>
    Public Shared Function CalcLoadValues(aLoad As SVSeismicDynamicLoad) As Boolean
        If (aLoad Is Nothing) Then
            Return False
        End If
        If (aLoad.Amplitude <= 0.0 OrElse aLoad.Function_Duration <= 0.0 _
            OrElse aLoad.Frequency <= 0.0 OrElse aLoad.Time_increment <= 0.0) Then
            Return False
        End If
        'Set up the TimeList and LoadList
        aLoad.TimeList = New List(Of Double)
        ' Earlier samples are discarded rather than appended to. List objects obtained from the
        ' properties before this call keep their old contents.
        aLoad.LoadList = New List(Of Double)
        Try
            Dim I As Integer
            Dim aTimeValue As Double
            Dim aLoadValue As Double
            ' The sample count is CInt(Function_Duration / Time_increment), and CInt rounds half
            ' to even. Duration 1.0 with increment 0.25 gives 4 samples at 0, 0.25, 0.5 and 0.75,
            ' so the end time itself is never sampled. Increment 0.3 gives 3.33, which becomes 3
            ' samples. Increment 0.4 gives 2.5, which rounds to 2 samples.
            For I = 0 To CInt(aLoad.Function_Duration / aLoad.Time_increment) - 1
                ' Each time is computed from the index rather than by adding increments, so
                ' rounding error does not build up across steps.
                aTimeValue = I * aLoad.Time_increment
                aLoad.TimeList.Add(aTimeValue)
                If (aLoad.Trigonometric_Function = SVSeismicDynamicLoad.SEISMIC_DYNAMIC_LOAD_FUNCTION.SIN) Then
                    ' The angle is 2 * pi * Frequency * time, in radians. For example, Amplitude 2,
                    ' Frequency 0.5 and time 0.5 give 2 * sin(pi / 2) = 2.
                    aLoadValue = aLoad.Amplitude * Math.Sin(2.0 * Math.PI * aLoad.Frequency * aTimeValue)
                    aLoad.LoadList.Add(aLoadValue)
                ElseIf (aLoad.Trigonometric_Function = SVSeismicDynamicLoad.SEISMIC_DYNAMIC_LOAD_FUNCTION.COS) Then
                    ' The cosine starts at full amplitude at time 0. For example, Amplitude 2,
                    ' Frequency 0.5 and time 1.0 give 2 * cos(pi) = -2.
                    aLoadValue = aLoad.Amplitude * Math.Cos(2.0 * Math.PI * aLoad.Frequency * aTimeValue)
                    aLoad.LoadList.Add(aLoadValue)
                End If
            Next
            ' Also returns True when the count rounds to zero. For example, duration 0.1 with
            ' increment 0.3 gives CInt(0.33) = 0, so the loop does not run and both lists stay
            ' empty.
            Return True

        Catch ex As Exception
            ' Any exception becomes False, and the lists may then hold only the samples added
            ' before the failure.
            Return False
        End Try
    End Function

End Class
#End Region

#Region "Dynamic Multiplier Definition"
''' <summary>
''' One force multiplier. Its shape, timing and sample lists are stored as given.
''' </summary>
<Serializable>
Public Class SVSeismicForceMultiplier


    Private _Name As String = ""
    Private _Amplitude As Double = 0.0
    Private _Frequency As Double = 0.0
    Private _Time_Duration As Double = 0.0
    Private _Time_increment As Double = 0.0
    Private _Time_Start As Double = 0.0
    Private _Phase As Double = 0.0
    Private _Enable As Boolean = True
    ''' <summary>
    ''' Starts at 0, whereas SVSeismicForce.Index starts at -1.
    ''' </summary>
    Private _Index As Integer = 0
    Private _ForceType As MULTIPLIER_TYPE = MULTIPLIER_TYPE.T_STEP
    ''' <summary>
    ''' Created at declaration, so a new instance already has empty Times and Values lists without a
    ''' constructor.
    ''' </summary>
    Private _Times As List(Of Double) = New List(Of Double)
    Private _Values As List(Of Double) = New List(Of Double)
    Private _Assigned As Boolean = False

    <Serializable>
    Enum MULTIPLIER_TYPE
        'All dynamic load function type has a unit of seconds
        T_STEP = 0
        RAMP = 1
        HARMONIC = 2
    End Enum

#Region "Dynamic Load: Properties Implement"

    Public Property MultiplierName() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Amplitude() As Double
        Get
            Return _Amplitude
        End Get
        Set(ByVal value As Double)
            _Amplitude = value
        End Set
    End Property

    Public Property Frequency() As Double
        Get
            Return _Frequency
        End Get
        Set(ByVal Value As Double)
            _Frequency = Value
        End Set
    End Property
    Public Property Time_Duration() As Double
        Get
            Return _Time_Duration
        End Get
        Set(ByVal Value As Double)
            _Time_Duration = Value
        End Set
    End Property

    Public Property Time_increment() As Double
        Get
            Return _Time_increment
        End Get
        Set(ByVal Value As Double)
            _Time_increment = Value
        End Set
    End Property

    Public Property Time_Start() As Double
        Get
            Return _Time_Start
        End Get
        Set(ByVal Value As Double)
            _Time_Start = Value
        End Set
    End Property

    Public Property Phase() As Double
        Get
            Return _Phase
        End Get
        Set(ByVal Value As Double)
            _Phase = Value
        End Set
    End Property
    Public Property Enable() As Boolean
        Get
            Return _Enable
        End Get
        Set(ByVal value As Boolean)
            _Enable = value
        End Set
    End Property

    'Index of the dynamic multiplier
    Public Property Index() As Integer
        Get
            Return _Index
        End Get
        Set(ByVal value As Integer)
            _Index = value
        End Set
    End Property

    Public Property Times() As List(Of Double)
        Get
            Return _Times
        End Get
        Set(ByVal value As List(Of Double))
            _Times = value
        End Set
    End Property

    Public Property Values() As List(Of Double)
        Get
            Return _Values
        End Get
        Set(ByVal value As List(Of Double))
            _Values = value
        End Set
    End Property


    Public Property ForceType() As MULTIPLIER_TYPE
        Get
            Return _ForceType
        End Get
        Set(ByVal Value As MULTIPLIER_TYPE)
            _ForceType = Value
        End Set
    End Property
    Public Property Assigned() As Boolean
        Get
            Return _Assigned
        End Get
        Set(ByVal Value As Boolean)
            _Assigned = Value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' A sampled motion or force record: time/value pairs plus the peak and duration derived from them.
''' </summary>
<Serializable>
Public Class SVSeismicForce

    <Serializable>
    Enum FORCE_TYPE
        FORCE = 0
        DISPLACEMENT = 1
        VELOCITY = 2
        ACCELERATION = 3
    End Enum

    Private _Name As String = ""
    Private _Peak_Value As Double = 0.0
    Private _Duration As Double = 0.0
    Private _Times As List(Of Double)
    Private _Values As List(Of Double)
    Private _Enable As Boolean = True
    Private _ForceType As FORCE_TYPE = FORCE_TYPE.DISPLACEMENT
    Public Index As Integer = -1
    ''' <summary>
    ''' Starts at -1.
    ''' </summary>
    Private _MultiplierIndex As Integer = -1
    Private _Imported As Boolean = False
    Private _Assigned As Boolean = False
    Private _UseGUnits As Boolean = False
    Private _ApplyDriftCorrection As Boolean = False

    ''' <summary>
    ''' Stored only. Nothing in this class multiplies Values by it.
    ''' </summary>
    Private _UnitCoefficient As Double = 1.0

    ''' <summary>
    ''' The backing fields have no initializers, so both tests pass on a fresh instance and the
    ''' lists are created through the property setters.
    ''' </summary>
    Public Sub New()
        If Times Is Nothing Then
            Times = New List(Of Double)
        End If

        If Values Is Nothing Then
            Values = New List(Of Double)
        End If
    End Sub

#Region "Dynamic Force: Properties Implement"

    Public Property MotionName() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Peak_Value() As Double
        Get
            Return _Peak_Value
        End Get
        Set(ByVal Value As Double)
            _Peak_Value = Value
        End Set
    End Property
    Public Property Duration() As Double
        Get
            Return _Duration
        End Get
        Set(ByVal Value As Double)
            _Duration = Value
        End Set
    End Property

    Public Property Enable() As Boolean
        Get
            Return _Enable
        End Get
        Set(ByVal value As Boolean)
            _Enable = value
        End Set
    End Property

    Public Property Times() As List(Of Double)
        Get
            Return _Times
        End Get
        Set(ByVal value As List(Of Double))
            _Times = value
        End Set
    End Property

    Public Property Values() As List(Of Double)
        Get
            Return _Values
        End Get
        Set(ByVal value As List(Of Double))
            _Values = value
        End Set
    End Property

    Public Property MultiplierIndex() As Integer
        Get
            Return _MultiplierIndex
        End Get
        Set(ByVal Value As Integer)
            _MultiplierIndex = Value
        End Set
    End Property

    Public Property ForceType() As FORCE_TYPE
        Get
            Return _ForceType
        End Get
        Set(ByVal Value As FORCE_TYPE)
            _ForceType = Value
        End Set
    End Property

    Public Property Imported() As Boolean
        Get
            Return _Imported
        End Get
        Set(ByVal Value As Boolean)
            _Imported = Value
        End Set
    End Property

    Public Property Assigned() As Boolean
        Get
            Return _Assigned
        End Get
        Set(ByVal Value As Boolean)
            _Assigned = Value
        End Set
    End Property

    Public Property UnitCoefficient() As Double
        Get
            Return _UnitCoefficient
        End Get
        Set(ByVal value As Double)
            _UnitCoefficient = value
        End Set
    End Property

    Public Property UseGUnits() As Boolean
        Get
            Return _UseGUnits
        End Get
        Set(ByVal value As Boolean)
            _UseGUnits = value
        End Set
    End Property

    Public Property ApplyDrifCorrection() As Boolean
        Get
            Return _ApplyDriftCorrection
        End Get
        Set(ByVal value As Boolean)
            _ApplyDriftCorrection = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Empties the existing lists in place, so any other holder of the same list objects sees them
    ''' emptied too. Name, ForceType, Enable and the flags are kept. Times and Values must not be
    ''' Nothing.
    ''' </summary>
    Public Sub clear()
        Times.Clear()
        Values.Clear()
        _Peak_Value = 0.0
        _Duration = 0.0
        MultiplierIndex = 0
    End Sub
    ''' <summary>
    ''' If either argument is Nothing, nothing changes. Otherwise the elements are copied into the
    ''' current lists; the two lengths are not compared, and peak and duration are not recomputed.
    ''' Passing Times or Values themselves empties them, because Clear runs before AddRange reads
    ''' the argument.
    ''' </summary>
    Public Sub AddDataRange(x As List(Of Double), y As List(Of Double))
        If (x Is Nothing OrElse y Is Nothing) = True Then
            Return
        End If
        Times.Clear()
        Values.Clear()
        Times.AddRange(x)
        Values.AddRange(y)
    End Sub
    ''' <summary>
    ''' Needs both lists non-empty: Min and Max throw on an empty sequence, and Times(Times.Count -
    ''' 1) fails on an empty list. Only Nothing lists are screened out.
    ''' </summary>
    Public Sub CalcPeakAndDuring()
        If (Times Is Nothing OrElse Values Is Nothing) = True Then
            Return
        End If
        ' The peak is the largest magnitude. For Values {-3, 1, 2} it is Max(|-3|, |2|) = 3.
        Me.Peak_Value = Math.Max(Math.Abs(Values.Min()), Math.Abs(Values.Max()))
        ' Uses the first and last entries, not the minimum and maximum, so the result assumes
        ' Times is in ascending order. Times {0.5, ..., 10.5} give 10.0.
        Me.Duration = Times(Times.Count - 1) - Times(0)
    End Sub


End Class

''' <summary>
''' Display names for multiplier and motion enum values.
''' </summary>
Public Class SVSeismicForceHelper

    Public Sub New()

    End Sub
    ''' <summary>
    ''' An unlisted value returns an empty string.
    ''' </summary>
    Public Shared Function GetForceMultiplierTypeName(f As SVSeismicForceMultiplier.MULTIPLIER_TYPE) As String
        Select Case f

            Case SVSeismicForceMultiplier.MULTIPLIER_TYPE.T_STEP
                Return "Step"

            Case SVSeismicForceMultiplier.MULTIPLIER_TYPE.RAMP
                Return "Ramp"

            Case SVSeismicForceMultiplier.MULTIPLIER_TYPE.HARMONIC
                Return "Harmonic"

        End Select
        Return ""
    End Function
    ''' <summary>
    ''' Cases are listed in a different order from the enum, but each value maps to its own label.
    ''' An unlisted value returns an empty string.
    ''' </summary>
    Public Shared Function GetMotionTypeName(f As SVSeismicForce.FORCE_TYPE) As String
        Select Case f

            Case SVSeismicForce.FORCE_TYPE.ACCELERATION
                Return "Acceleration"

            Case SVSeismicForce.FORCE_TYPE.DISPLACEMENT
                Return "Displacement"

            Case SVSeismicForce.FORCE_TYPE.FORCE
                Return "Force"

            Case SVSeismicForce.FORCE_TYPE.VELOCITY
                Return "Velocity"

        End Select
        Return ""
    End Function

End Class


''' <summary>
''' Serialized to XML under the root element SVSXMLSeismicLoad. The public list fields are what
''' XmlSerializer writes.
''' </summary>
<Serializable()> <System.Xml.Serialization.XmlRoot("SVSXMLSeismicLoad")> Public Class SVSeismicLoadOutput
    Inherits SYMENIA.CalroTec.Utilities.XMLFile
    Public LineLoadList As List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad)
    Public DistributedLoadList As List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad)
    Public pointLoadList As List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.Point_Load_3D)
    Public distributedLoad3DList As List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.Distributed_Load_3D)
    ''' <summary>
    ''' Creates all four lists so that none is Nothing when the object is serialized.
    ''' </summary>
    Public Sub New()
        LineLoadList = New List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.LineLoad)
        DistributedLoadList = New List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.DistributedLoad)
        pointLoadList = New List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.Point_Load_3D)
        distributedLoad3DList = New List(Of SYMENIA.SVSFEModels.EvneRa.Common.Slope_DEF.Distributed_Load_3D)
    End Sub
    ''' <summary>
    ''' Any exception, including one from creating or writing the file, is passed on to the caller
    ''' after the memory stream is closed.
    ''' </summary>
    Protected Overrides Sub UpgradeAndWriteFile(ByVal fileName As String)
        Dim xmlStream As System.IO.MemoryStream = Nothing
        Try
            ' The serializer is built for the runtime type from Me.GetType(), so public fields
            ' added by a derived class are written too.
            Dim serial As System.Xml.Serialization.XmlSerializer = GetXmlSerializer(Me.GetType())

            If (Me IsNot Nothing) Then
                xmlStream = New System.IO.MemoryStream()
                serial.Serialize(xmlStream, Me)
                xmlStream.Position = 0
            End If
            ' Writes the file with tab indentation and CRLF line ends. XmlWriter.Create replaces
            ' any existing file at that path, and the Using block closes the writer even when
            ' Serialize throws.
            Using xmlWriter As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(fileName, _
                New System.Xml.XmlWriterSettings() With {.Indent = True, .IndentChars = ("" & vbTab), .NewLineChars = vbCrLf})
                serial.Serialize(xmlWriter, Me)
            End Using
        Catch ex As Exception
            ' Throw without an argument keeps the original stack trace.
            Throw
        Finally
            ' Runs on success and on failure, so the memory stream is closed either way.
            If (xmlStream IsNot Nothing) Then xmlStream.Close()
        End Try
    End Sub
End Class

#End Region


End Namespace
