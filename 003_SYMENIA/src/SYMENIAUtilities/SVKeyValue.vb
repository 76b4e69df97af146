' Holds a pair of doubles, a key and a value, plus minimum and maximum fields. ConvertUnitWithTime
' treats the key as a time. The unit conversion methods rewrite the key and value in place through
' UNITS. They do so only when the unit system or the time unit changes. Equality and hashing use
' only the key, while ordering goes through the shared SortBy delegate, which defaults to
' comparing values.
Imports SYMENIA.SVSFEModels.GeneralDEF

Namespace SYMENIAUtilities
<Serializable()>
Public Class SVKeyValue
    Implements IComparable(Of SVKeyValue)
    Private _keyVaue As Double
    Private _varValue As Double
    Private _maxValue As Double
    Private _minValue As Double

    ''' <summary>
    ''' This delegate is shared by all instances, so changing it changes how every SVKeyValue list
    ''' sorts; for example, set it to SortByTime before List.Sort to order by key.
    ''' </summary>
    Public Shared SortBy As ComparisionDelegate = AddressOf SortByValue

    Delegate Function ComparisionDelegate(this As SVKeyValue, other As SVKeyValue) As Integer

    Public Sub New()
    End Sub

    Public Sub New(ByVal keyValue As Double, ByVal varValue As Double)
        _keyVaue = keyValue
        _varValue = varValue
    End Sub

    Public Property VarValue As Double
        Get
            Return _varValue
        End Get

        Set(value As Double)
            _varValue = value
        End Set
    End Property

    Public Property MinValue As Double
        Get
            Return _minValue
        End Get
        Set(value As Double)
            _minValue = value
        End Set
    End Property

    Public Property MaxValue As Double
        Get
            Return _maxValue
        End Get
        Set(value As Double)
            _maxValue = value
        End Set
    End Property

    Public Property KeyValue As Double
        Get
            Return _keyVaue
        End Get
        Set(value As Double)
            _keyVaue = value
        End Set
    End Property

    ''' <summary>
    ''' Get the key value and var value in array.
    ''' </summary>
    Public Function ToStringArray() As String()
        ' Both doubles are converted to strings implicitly, giving a two-element array with the
        ' key first and then the value.
        Return New String() {KeyValue, VarValue}
    End Function

    Public Sub ConvertUnitWithTime(ByVal oldUnit As UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As UNIT_TYPE, ByVal newTimeUnit As String, ByVal valValueUnitName As String)
        ' Nothing changes when both the unit system and the time unit match; otherwise the key is
        ' converted as a time, and the value through its unit name.
        If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
            KeyValue = UNITS.ConvertTime(oldTimeUnit, newTimeUnit, KeyValue)
            VarValue = UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, valValueUnitName, oldUnit, newUnit, oldTimeUnit, newTimeUnit, VarValue)
        End If
    End Sub

    Public Sub ConvertUnit(ByVal oldUnit As UNIT_TYPE, ByVal oldTimeUnit As String, ByVal newUnit As UNIT_TYPE, ByVal newTimeUnit As String, ByVal isKeyValueWithTime As Boolean, ByVal keyValueUnit As String, ByVal isVarValueWithTime As Boolean, ByVal valValueUnitName As String)
        ' True when converting from the imperial system; passed to ConvertUnits as its direction
        ' flag.
        Dim isUSCByOldUnit As Boolean = oldUnit = UNIT_TYPE.IMPERIAL
        If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
            If isKeyValueWithTime Then
                KeyValue = UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, keyValueUnit, oldUnit, newUnit, oldTimeUnit, newTimeUnit, KeyValue)
            ElseIf keyValueUnit IsNot Nothing AndAlso oldUnit <> newUnit Then
                KeyValue = UNITS.ConvertUnits(keyValueUnit, isUSCByOldUnit, KeyValue)
            End If

            If isVarValueWithTime Then
                VarValue = UNITS.ConvertUnitsWithTime(GlobalSettings.SoftwareID, valValueUnitName, oldUnit, newUnit, oldTimeUnit, newTimeUnit, VarValue)
            Else
                ' The value follows the same rule: if it has no time dependence, it changes only
                ' with a unit name and a different unit system.
                If valValueUnitName IsNot Nothing AndAlso oldUnit <> newUnit Then
                    VarValue = UNITS.ConvertUnits(valValueUnitName, isUSCByOldUnit, VarValue)
                End If
            End If
        End If
    End Sub

    Public Overrides Function Equals(obj As System.Object) As Boolean
        If Me Is obj Then Return True
        Dim tmp As SVKeyValue = TryCast(obj, SVKeyValue)
        If tmp IsNot Nothing Then
            ' Only KeyValue is compared, so entries that share a key are equal whatever their
            ' values.
            Return KeyValue.Equals(tmp.KeyValue)
        Else
            Return False
        End If
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Hashes only the key, matching Equals, so equal entries share a hash.
        Return GetType(SVKeyValue).GetHashCode() Xor KeyValue.GetHashCode()
    End Function

    Public Function CompareTo(other As SVKeyValue) As Integer Implements IComparable(Of SVKeyValue).CompareTo
        ' Nothing ranks before every instance.
        If other Is Nothing Then Return 1
        ' Restores the default value ordering if the shared delegate was cleared.
        If SortBy Is Nothing Then SortBy = AddressOf SortByValue
        Return SortBy(Me, other)
    End Function

    Public Shared Function SortByTime(this As SVKeyValue, other As SVKeyValue) As Integer
        ' Sorts ascending by key; for example, keys 1.5 and 3.0 give -1, so 1.5 comes first.
        Return this.KeyValue.CompareTo(other.KeyValue)
    End Function

    Public Shared Function SortByValue(this As SVKeyValue, other As SVKeyValue) As Integer
        ' Sorts ascending by value; Double.CompareTo places NaN before all numbers.
        Return this.VarValue.CompareTo(other.VarValue)
    End Function

End Class
End Namespace
