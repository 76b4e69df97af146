' Collects error reports in memory, grouped by the software they belong to. ErrorReport is a
' serializable record of an id, a source, a message and a suggested fix. ErrorReportFactory keeps
' one shared dictionary of report lists. addError creates the dictionary on first use, and
' NewErrorReport clears all reports by replacing it.
Option Explicit On

Namespace SYMENIAUtilities
<Serializable()>
Public Class ErrorReport
    Private errId As String
    Private errSource As String
    Private errMsg As String
    Private fixingSuggestion As String

    Public Sub New()
    End Sub

    Public Sub New(ByVal id As String, ByVal errorSource As String, ByVal errorMsg As String, ByVal suggestion As String)
        errId = id
        errSource = errorSource
        errMsg = errorMsg
        fixingSuggestion = suggestion
    End Sub

    Public Property ErrorId() As String
        Get
            Return errId
        End Get
        Set(ByVal Value As String)
            errId = Value
        End Set
    End Property

    Public Property ErrorSource() As String
        Get
            Return errSource
        End Get
        Set(ByVal Value As String)
            errSource = Value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            Return errMsg
        End Get
        Set(ByVal Value As String)
            errMsg = Value
        End Set
    End Property

    Public Property SuggestionToFix() As String
        Get
            Return fixingSuggestion
        End Get
        Set(ByVal Value As String)
            fixingSuggestion = Value
        End Set
    End Property
End Class

Public Class ErrorReportFactory
    ''' <summary>
    ''' Shared by all callers in the process, and stays Nothing until NewErrorReport or addError
    ''' runs.
    ''' </summary>
    Private Shared errDic As IDictionary(Of GlobalSettings.SYMENIA_SOFTWARE, IList(Of ErrorReport))
    Public Shared Sub NewErrorReport()
        errDic = New Dictionary(Of GlobalSettings.SYMENIA_SOFTWARE, IList(Of ErrorReport))
    End Sub

    ''' <summary>
    ''' Appends reports in call order and keeps duplicates. The list for a software id is created
    ''' the first time that id is reported.
    ''' </summary>
    Public Shared Sub addError(ByVal applicationId As GlobalSettings.SYMENIA_SOFTWARE, ByVal errID As String, ByVal errSource As String, ByVal errMsg As String, ByVal suggestion As String)
        If errDic Is Nothing Then NewErrorReport()
        Dim reportList As IList(Of ErrorReport)

        If Not errDic.ContainsKey(applicationId) Then
            reportList = New List(Of ErrorReport)
            errDic.Add(applicationId, reportList)
        Else
            reportList = errDic(applicationId)
        End If
        reportList.Add(New ErrorReport(errID, errSource, errMsg, suggestion))
    End Sub

    ''' <summary>
    ''' Returns the live dictionary rather than a copy, or Nothing if no error has been added or
    ''' reset yet.
    ''' </summary>
    Public Shared Function GetErrorDictionary() As IDictionary(Of GlobalSettings.SYMENIA_SOFTWARE, IList(Of ErrorReport))
        Return errDic
    End Function

    ''' <summary>
    ''' An id with no reports gets a new empty list that is not stored, so adding to that list
    ''' records nothing in the factory.
    ''' </summary>
    Public Shared Function GetErrReportList(ByVal applicationId As GlobalSettings.SYMENIA_SOFTWARE) As IList(Of ErrorReport)
        Dim rptList As IList(Of ErrorReport)
        If errDic IsNot Nothing AndAlso errDic.ContainsKey(applicationId) Then
            rptList = errDic(applicationId)
        Else
            rptList = New List(Of ErrorReport)
        End If
        Return rptList
    End Function
End Class
End Namespace
