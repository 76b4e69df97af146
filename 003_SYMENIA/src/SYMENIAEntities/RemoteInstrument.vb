Imports SYMENIA.SVSFEModels
Imports SCG = System.Collections.Generic

Namespace SYMENIAEntities

    ''' <summary>
    ''' Derived entities will be observed by sensors in real life and will obtain information at determined times.
    ''' </summary>
    <Serializable> Public MustInherit Class RemoteInstrument : Inherits FilledEntity

#Region "Constants And Variables"

        ''' <summary>
        ''' Shows the date down to the hour only, the same precision TrimmedDateTime keeps.
        ''' </summary>
        Public Const DateFormatHours As String = "MMMM dd, yyyy : h tt"

        ''' <summary>
        ''' Last DateTime in which values of the sensor were synchronized.
        ''' </summary>
        Public LastSync As Date = Nothing

        ''' <summary>
        ''' Holds the unit of time used for determined points in time.
        ''' </summary>
        Public TimeUnit As GeneralDEF.TimeUnits = GeneralDEF.TimeUnits.Days

        ''' <summary>
        ''' Holds the system of time.
        ''' </summary>
        Public TimeSystem As TimeSystems = TimeSystems.Relative

        ''' <summary>
        ''' Holds the time reference point using a Date.
        ''' </summary>
        Public ReferenceDate As Date = TrimmedDateTime(Date.Now)


#End Region

#Region "Functions"

        ''' <summary>
        ''' Drops minutes, seconds and milliseconds, so 14:37:52 becomes 14:00:00 on the same day.
        ''' The result has an unspecified DateTimeKind.
        ''' </summary>
        Public Shared Function TrimmedDateTime(dt As Date) As Date
            Return New Date(dt.Year, dt.Month, dt.Day, dt.Hour, 0, 0)
        End Function

#End Region

#Region "System"

        Public MustOverride Function GetLastObservationTime() As Double

        Public MustOverride Function GetLastObservationValue() As String

        Public MustOverride Function GetExistingTimes() As SCG.HashSet(Of Double)

        ''' <summary>
        ''' Relative times have no calendar anchor and give Nothing. Absolute treats t as an OLE
        ''' Automation date, and Hybrid counts t in TimeUnit from ReferenceDate.
        ''' </summary>
        Public Function DateTimeFromTime(t As Double) As Date?
            Select Case TimeSystem
                Case TimeSystems.Absolute
                    Return Date.FromOADate(t)
                Case TimeSystems.Hybrid
                    Return GeneralDEF.UNITS.GetDate(t, TimeUnit, ReferenceDate)
            End Select
            Return Nothing
        End Function

        <Serializable>
        Public Enum TimeSystems
            Relative
            Absolute
            Hybrid
        End Enum

        Public Overrides Sub MemberCopy(other As EntityBase)
            MyBase.MemberCopy(other)

            ' other must be a RemoteInstrument or this conversion fails.
            Dim ri As RemoteInstrument = other

            Me.LastSync = ri.LastSync
            Me.TimeSystem = ri.TimeSystem
            Me.ReferenceDate = ri.ReferenceDate
            Me.TimeUnit = ri.TimeUnit
        End Sub

#End Region

    End Class

End Namespace
