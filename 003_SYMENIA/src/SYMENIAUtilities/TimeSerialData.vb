Imports System.Math
Imports System.Windows.Forms

Namespace SYMENIAUtilities
''' <summary>
''' One key/value point with min and max bounds; CompareTo delegates to the shared SortBy, so
''' changing it reorders every sort of every instance.
''' </summary>
<Serializable()> _
Public Class TimeSerialData
    Implements IComparable(Of TimeSerialData)

    ' Start with default sort delegate
    ' can be changed with e.g. mydata.SortBy = AddressOf TimeSerialData.SortByValue
    Public Shared SortBy As ComparisionDelegate = AddressOf SortByValue

    Public Sub New()

    End Sub

    Public Sub New(ByVal keyValue As Double, ByVal varValue As Double)
        _keyVaue = keyValue
        _varValue = varValue
    End Sub

    ''' <summary>
    ''' Copy constructor.
    ''' </summary>
    ''' <param name="obj">Thing to copy.</param>
    Public Sub New(ByVal obj As TimeSerialData)
        ' Copies all four fields, so the copy passes HasSameSettingsAs with its source.
        If obj Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Me._keyVaue = obj._keyVaue
        Me._varValue = obj._varValue
        Me._maxValue = obj._maxValue
        Me._minValue = obj._minValue
    End Sub

    ''' <summary>
    ''' Compares all four fields exactly, unlike Equals, which looks only at the key.
    ''' </summary>
    Public Function HasSameSettingsAs(ByVal tsd As TimeSerialData) As Boolean
        If tsd._keyVaue <> _keyVaue Then Return False
        If tsd._varValue <> _varValue Then Return False
        If tsd._maxValue <> _maxValue Then Return False
        If tsd._minValue <> _minValue Then Return False
        Return True
    End Function

    Private _keyVaue As Double
    Private _varValue As Double
    Private _maxValue As Double
    Private _minValue As Double

    Public Property VarValue() As Double
        Get
            Return Me._varValue
        End Get
        Set(ByVal value As Double)
            Me._varValue = value
        End Set
    End Property

    Public Property MinValue() As Double
        Get
            Return Me._minValue
        End Get
        Set(ByVal value As Double)
            Me._minValue = value
        End Set
    End Property

    Public Property MaxValue() As Double
        Get
            Return Me._maxValue
        End Get
        Set(ByVal value As Double)
            Me._maxValue = value
        End Set
    End Property

    Public Property KeyValue() As Double
        Get
            Return _keyVaue
        End Get
        Set(ByVal value As Double)
            Me._keyVaue = value
        End Set
    End Property

    ''' <summary>
    ''' CStr formats with the current culture, so 1.5 becomes "1,5" under a comma-decimal culture.
    ''' </summary>
    Public Function ToStringArray() As String()
        Dim arr(1) As String
        arr(0) = CStr(KeyValue)
        arr(1) = CStr(VarValue)
        Return arr
    End Function

    ''' <summary>
    ''' The key is converted as a time between time units and the value through the unit-aware time
    ''' conversion; nothing runs when neither the unit system nor the time unit changes, and min and
    ''' max are not converted.
    ''' </summary>
    Public Sub ConvertUnitWithTime(ByVal oldUnit As SVSFEModels.GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As SVSFEModels.GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String, ByVal valValueUnitName As String)
        If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
            KeyValue = SYMENIA.SVSFEModels.GeneralDEF.UNITS.ConvertTime(oldTimeUnit, newTimeUnit, KeyValue)
            VarValue = SYMENIA.SVSFEModels.GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, valValueUnitName, oldUnit, newUnit, oldTimeUnit, newTimeUnit, VarValue, "", "")
        End If
    End Sub

    ''' <summary>
    ''' Each of key and value gets either the time-aware conversion or the plain one; the plain one
    ''' runs only when the unit system changes and a unit name is given, so a change of time unit
    ''' alone leaves non-time quantities as they are.
    ''' </summary>
    Public Sub ConvertUnit(ByVal oldUnit As SVSFEModels.GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As SVSFEModels.GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String, ByVal isKeyValueWithTime As Boolean, ByVal keyValueUnit As String, ByVal isVarValueWithTime As Boolean, ByVal valValueUnitName As String)
        Dim bIsMetric As Boolean
        bIsMetric = oldUnit = SVSFEModels.GeneralDEF.UNIT_TYPE.IMPERIAL
        If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
            If isKeyValueWithTime Then
                KeyValue = SYMENIA.SVSFEModels.GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, keyValueUnit, oldUnit, newUnit, oldTimeUnit, newTimeUnit, KeyValue, "", "")
            ElseIf oldUnit <> newUnit AndAlso keyValueUnit IsNot Nothing Then
                KeyValue = SYMENIA.SVSFEModels.GeneralDEF.UNITS.ConvertUnits(keyValueUnit, bIsMetric, KeyValue)
            End If
            If isVarValueWithTime Then
                VarValue = SYMENIA.SVSFEModels.GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, valValueUnitName, oldUnit, newUnit, oldTimeUnit, newTimeUnit, VarValue, "", "")
            Else
                If oldUnit <> newUnit AndAlso valValueUnitName IsNot Nothing Then
                    VarValue = SYMENIA.SVSFEModels.GeneralDEF.UNITS.ConvertUnits(valValueUnitName, bIsMetric, VarValue)
                End If
            End If
        End If
    End Sub
    'Equals method describes object equality
    Public Overrides Function Equals(ByVal obj As Object) As Boolean

        ' Two points are equal when their keys are equal, whatever their values; Double.Equals
        ' treats NaN as equal to NaN.
        If Object.ReferenceEquals(Me, obj) Then
            Return True
        End If

        Dim tsd As TimeSerialData = TryCast(obj, TimeSerialData)
        If tsd IsNot Nothing Then
            Return Me.KeyValue.Equals(tsd.KeyValue)
        Else
            Return False
        End If

    End Function

    'GetHashCode method gets a hash value for an object
    Public Overrides Function GetHashCode() As Integer
        ' Built from the key only, to stay consistent with Equals.
        Return GetType(TimeSerialData).GetHashCode() Xor Me.KeyValue.GetHashCode()
    End Function

    Public Function [CompareTo](ByVal other As TimeSerialData) As Integer Implements System.IComparable(Of TimeSerialData).CompareTo
        ' Nothing sorts before any instance; a cleared SortBy is restored to SortByValue so
        ' comparing never calls a null delegate.
        If other Is Nothing Then
            Return 1
        End If
        If SortBy Is Nothing Then
            SortBy = AddressOf SortByValue
        End If
        Return SortBy(Me, other)
    End Function

    ''' <summary>
    ''' Double.CompareTo orders NaN before every number.
    ''' </summary>
    Public Shared Function SortByKey(ByVal this As TimeSerialData, ByVal other As TimeSerialData) As Integer
        Return this.KeyValue.CompareTo(other.KeyValue)
    End Function

    Public Shared Function SortByValue(ByVal this As TimeSerialData, ByVal other As TimeSerialData) As Integer
        Return this.VarValue.CompareTo(other.VarValue)
    End Function


    Public Delegate Function ComparisionDelegate(ByVal this As TimeSerialData, ByVal other As TimeSerialData) As Integer

    Public Property Time() As String
        Get
            Return Nothing
        End Get
        Set(ByVal value As String)
            _keyVaue = value
        End Set
    End Property
End Class
End Namespace
