Namespace SYMENIAUtilities
''' <summary>
''' Carries download progress as byte counts, as a state text, or as a percentage with a state text.
''' Fields that a constructor does not set keep their defaults of 0 or Nothing.
''' </summary>
Public Class DownloadEventArgs
    Inherits EventArgs

    Private _percentDone As Integer
    Private _downloadState As String
    Private _totalFileSize As Long
    Private _currentFileSize As Long

    Public Property TotalFileSize() As Long
        Get
            Return _totalFileSize
        End Get
        Set(value As Long)
            _totalFileSize = value
        End Set
    End Property

    Public Property CurrentFileSize() As Long
        Get
            Return _currentFileSize
        End Get
        Set(value As Long)
            _currentFileSize = value
        End Set
    End Property

    Public Sub New(totalFileSize As Long, currentFileSize As Long)
        _totalFileSize = totalFileSize
        _currentFileSize = currentFileSize
        ' VB "/" divides as Double, so 250 of 1000 gives 0.25*100 = 25, and CInt rounds halves to
        ' even. With a zero total PercentDone stays 0. Setting either size later does not
        ' recompute it.
        If totalFileSize <> 0 Then _percentDone = CInt(currentFileSize / totalFileSize * 100)

    End Sub
    Public Sub New(state As String)
        _downloadState = state
    End Sub
    Public Sub New(percentDone As Integer, state As String)
        _percentDone = percentDone
        _downloadState = state
    End Sub

    Public ReadOnly Property PercentDone() As Integer
        Get
            Return _percentDone
        End Get
    End Property
    ''' <summary>
    ''' Description of what we are downloading
    ''' </summary>
    Public ReadOnly Property DownloadState() As String
        Get
            Return _downloadState
        End Get
    End Property

End Class
End Namespace
