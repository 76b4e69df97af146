Namespace SVSFEModels.ClimateBC
''' <summary>
''' Class to hold air temperature record.
''' </summary>
<Serializable()>
Public Class AirTemperatureRecord
    Implements IComparable(Of AirTemperatureRecord)

    ''' <summary>
    ''' Every value is nullable; the default constructor leaves all four null, and the two-value
    ''' constructor leaves min and max null.
    ''' </summary>
    Private _time As System.Nullable(Of Double)
    Private _temperature As System.Nullable(Of Double)
    Private _minTemp As System.Nullable(Of Double)
    Private _maxTemp As System.Nullable(Of Double)
    ''' <summary>
    ''' default constructor
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Construct a temperature record
    ''' </summary>
    ''' <param name="time"></param>
    ''' <param name="temperature"></param>
    Public Sub New(ByVal time As Double, ByVal temperature As Double)
        Me._time = New System.Nullable(Of Double)(time)
        Me._temperature = New System.Nullable(Of Double)(temperature)
    End Sub

    ''' <summary>
    ''' Construct a temperature record
    ''' </summary>
    ''' <param name="time"></param>
    ''' <param name="minTemperature"></param>
    ''' <param name="maxTemperature"></param>
    Public Sub New(ByVal time As Double, ByVal minTemperature As Double, ByVal maxTemperature As Double)
        Me._time = New System.Nullable(Of Double)(time)
        Me._minTemp = New System.Nullable(Of Double)(minTemperature)
        Me._maxTemp = New System.Nullable(Of Double)(maxTemperature)
        ' Average is the midpoint of min and max, e.g. min -4 and max 10 give 3.
        Me._temperature = New System.Nullable(Of Double)((minTemperature + maxTemperature) / 2.0)
    End Sub

    ''' <summary>
    ''' Get/Set time (day). Avg temperature at the given time
    ''' </summary>
    ''' <returns></returns>
    Public Property Time() As System.Nullable(Of Double)
        Get
            Return Me._time
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            Me._time = value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set average temperature
    ''' </summary>
    ''' <returns></returns>
    Public Property Temperature() As System.Nullable(Of Double)
        Get
            Return Me._temperature
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            Me._temperature = value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set min temperature
    ''' </summary>
    ''' <returns></returns>
    Public Property MinTemperature() As System.Nullable(Of Double)
        Get
            Return Me._minTemp
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            Me._minTemp = value
        End Set
    End Property

    ''' <summary>
    ''' Get/Set max temperature
    ''' </summary>
    ''' <returns></returns>
    Public Property MaxTemperature() As System.Nullable(Of Double)
        Get
            Return Me._maxTemp
        End Get
        Set(ByVal value As System.Nullable(Of Double))
            Me._maxTemp = value
        End Set
    End Property

    ''' <summary>
    ''' Compare to another or null
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns></returns>
    Public Function CompareTo(other As AirTemperatureRecord) As Integer Implements IComparable(Of AirTemperatureRecord).CompareTo
        If (other Is Nothing) Then
            Return 1
        Else
            ' Records compare equal when their times match or both have no time.
            If (Me.Time.Equals(other.Time)) Then
                Return 0
            Else
                ' A record with a time sorts after another record that has no time. A record without
                ' a time sorts before any non-null record.
                If (Me.Time.HasValue AndAlso (Not other.Time.HasValue OrElse Me.Time.Value > other.Time.Value)) Then
                    Return 1
                Else
                    Return -1
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Get time and temperature in string
    ''' </summary>
    ''' <returns></returns>
    Public Function ToStringArray() As String()
        ' Both strings stay empty unless time and average temperature are both present. Min and
        ' max are never written.
        Dim content() As String = {"", ""}
        If (Me.Time.HasValue AndAlso Me.Temperature.HasValue) Then
            ' Implicit Double-to-String conversion formats with the current culture, so the
            ' decimal separator varies by locale.
            content(0) = Me.Time.Value
            content(1) = Me.Temperature.Value
        End If
        Return content
    End Function

    ''' <summary>
    ''' Test equality 
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    Public Overrides Function Equals(obj As Object) As Boolean
        If Object.ReferenceEquals(Me, obj) Then
            Return True
        End If
        ' All four nullable values must match; two nulls count as equal.
        If (obj IsNot Nothing AndAlso TypeOf (obj) Is AirTemperatureRecord) Then
            Dim strData As AirTemperatureRecord = DirectCast(obj, AirTemperatureRecord)
            Return Me.Time.Equals(strData.Time) AndAlso
                    Me.Temperature.Equals(strData.Temperature) AndAlso
                    Me.MaxTemperature.Equals(strData.MaxTemperature) AndAlso
                    Me.MinTemperature.Equals(strData.MinTemperature)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Gets the hash code for the object.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function GetHashCode() As Integer
        ' Hashes the same four fields that Equals compares, so equal records give equal hashes. A
        ' null field contributes 0.
        Return GetType(AirTemperatureRecord).GetHashCode Xor
            Me.Time.GetHashCode Xor
            Me.Temperature.GetHashCode Xor
            Me.MinTemperature.GetHashCode Xor
            Me.MaxTemperature.GetHashCode
    End Function

    ''' <summary>
    ''' Do unit conversion
    ''' </summary>
    ''' <param name="oldUnit"></param>
    ''' <param name="oldTimeUnit"></param>
    ''' <param name="newUnit"></param>
    ''' <param name="newTimeUnit"></param>
    Public Sub ConvertUnit(ByVal oldUnit As GeneralDEF.UNIT_TYPE, ByVal oldTimeUnit As String,
                           ByVal newUnit As GeneralDEF.UNIT_TYPE, ByVal newTimeUnit As String)
        ' The temperature converter takes a flag for direction, True when the source is imperial.
        Dim oldUnitBool As Boolean = (oldUnit = GeneralDEF.UNIT_TYPE.IMPERIAL)
        ' Nothing is converted when both unit system and time unit are unchanged.
        If oldUnit <> newUnit OrElse oldTimeUnit <> newTimeUnit Then
            If Me.Time.HasValue Then
                ' Time uses the time-unit strings as well as the unit system.
                Me.Time = GeneralDEF.UNITS.ConvertUnitsWithTime(GlobalSettings.SYMENIA_SOFTWARE.SVFLUX, "time",
                                                     oldUnit, newUnit, oldTimeUnit, newTimeUnit, Me.Time.Value, "", "")
            End If
            If oldUnit <> newUnit AndAlso Me.Temperature.HasValue Then
                Me.Temperature = GeneralDEF.UNITS.ConvertUnits("temperature", oldUnitBool, Me.Temperature.Value)
            End If
            ' do max and min temp
            If oldUnit <> newUnit AndAlso Me.MinTemperature.HasValue Then
                Me.MinTemperature = GeneralDEF.UNITS.ConvertUnits("temperature", oldUnitBool, Me.MinTemperature.Value)
            End If
            If oldUnit <> newUnit AndAlso Me.MaxTemperature.HasValue Then
                Me.MaxTemperature = GeneralDEF.UNITS.ConvertUnits("temperature", oldUnitBool, Me.MaxTemperature.Value)
            End If
        End If
    End Sub
End Class
End Namespace
