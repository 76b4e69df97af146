' Loads borehole survey stations from a CSV file into a list of records, each a hole ID with the
' distance, azimuth and dip of one segment. Read fills in a default column layout when the
' configuration has none, parses through GenericCsv and replaces the whole list. Callers follow
' the import through ImportProgress, raised once with 0, and ImportComplete, which reports True
' only when reading finished and Abort is not set.
Option Strict On
Option Explicit On

Imports SYMENIA.CalroTec.Algorithms
Imports SYMENIA.CalroTec.Geometry
Imports SYMENIA.CalroTec.Collections

Namespace CalroTec.Importers
<Serializable> Public Class ImportBoreholeSurveyCSVFile
    Dim _notSaved As Boolean = True

    ' attributes
    Dim _abort As Boolean = False
    Dim _format As New CsvImportConfig
    Dim _surveys As New List(Of BoreholeSurvey)

    ''' <summary>
    ''' The memory barriers make a value set by another thread visible to Read. Read clears the flag
    ''' when it starts.
    ''' </summary>
    Public Property Abort() As Boolean
        Get
            Dim result = _abort
            Threading.Thread.MemoryBarrier()
            Return result
        End Get
        Set(ByVal Value As Boolean)
            Threading.Thread.MemoryBarrier()
            _abort = Value
        End Set
    End Property
    Public Property Format() As CsvImportConfig
        Get
            Return _format
        End Get
        Set(Value As CsvImportConfig)
            _format = Value
            _notSaved = True
        End Set
    End Property
    Public Property Surveys As List(Of BoreholeSurvey)
        Get
            Return _surveys
        End Get
        Set(value As List(Of BoreholeSurvey))
            _surveys = value
            _notSaved = True
        End Set
    End Property

    Public Function NeedsSaving() As Boolean
        Return _notSaved
    End Function
    Protected Sub MarkAsSaved()
        _notSaved = False
    End Sub
    ''' <summary>
    ''' Throws InvalidCastException unless obj is an ImportBoreholeSurveyCSVFile. Surveys are copied
    ''' field by field into new BoreholeSurvey objects, so editing one instance's records leaves the
    ''' other's unchanged.
    ''' </summary>
    Protected Sub MemberCopy(obj As Object)
        With CType(obj, ImportBoreholeSurveyCSVFile)
            _abort = ._abort
            _format = ._format
            _surveys.Clear()
            For Each pos In ._surveys
                Dim itm = New BoreholeSurvey
                itm.HoleID = pos.HoleID
                itm.Distance = pos.Distance
                itm.Azimuth = pos.Azimuth
                itm.Dip = pos.Dip
                _surveys.Add(itm)
            Next
        End With
    End Sub
    Public Sub Validate()
    End Sub

    Public Event ImportProgress(percent As Integer)
    Public Event ImportComplete(success As Boolean)
    Public Sub Read(filename As String)
        Dim completed As Boolean = False
        Try
            Abort = False
            ' With no columns configured, the default order is HoleID, Distance, Azimuth, Dip, and
            ' one header row is skipped. This changes _format itself.
            If _format.Columns Is Nothing OrElse _format.Columns.Count = 0 Then
                _format.Columns = New List(Of String)
                _format.Columns.Add("HoleID")
                _format.Columns.Add("Distance")
                _format.Columns.Add("Azimuth")
                _format.Columns.Add("Dip")
                _format.SkipFirstRows = 1
            End If


            RaiseEvent ImportProgress(0)
            Dim csv = New GenericCsv(Of BoreholeSurvey)(filename, _format)
            ' Clearing happens only after GenericCsv is constructed, so a failure in that
            ' constructor leaves the previous surveys in place.
            _surveys.Clear()
            _surveys.AddRange(csv.Data)
            _notSaved = True

            If Abort Then
            End If
            Validate()
            completed = True
        Finally
            ' This is raised even when reading throws, then with False.
            RaiseEvent ImportComplete(completed AndAlso Not Abort)
        End Try
    End Sub

    ''' <summary>
    ''' The tag in each CsvImportField matches a default column name set in Read.
    ''' </summary>
    Public Class BoreholeSurvey
        <CsvImportField("HoleID", FriendlyName:="Hole ID", Description:="Unique Borehole identifier")> Public HoleID As String
        <CsvImportField("Distance", FriendlyName:="Distance", Description:="Distance of Current Segment")> Public Distance As Double
        <CsvImportField("Azimuth", FriendlyName:="Azimuth", Description:="Azimuth of Current Segment")> Public Azimuth As Double
        <CsvImportField("Dip", FriendlyName:="Dip", Description:="Dip of Current Segment")> Public Dip As Double
    End Class
End Class
End Namespace
