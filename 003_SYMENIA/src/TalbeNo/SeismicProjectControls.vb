' Carries project-level settings for a seismic analysis: type, name, path, description, date, and
' the executable path, solver and analysis control strings used to run it. The defaults describe a
' two-dimensional "Untitled" project dated the day the object is created. Properties read or
' replace each setting, and the type can only be read.
Namespace TalbeNo
<Serializable()> Public Class SeismicProjectControls

    ''' <summary>
    ''' No member of this class assigns m_projectType after the initializer, and ProjectType has no
    ''' setter, so it reads Seismic2D unless serialized state restores a different value.
    ''' </summary>
    Private m_projectType As SeismicProjectType = SeismicProjectType.Seismic2D
    Private m_projectName As String = "Untitled"
    Private m_projectPath As String = "Untitled"
    Private m_projectDescription As String = ""
    ''' <summary>
    ''' Evaluated as each instance is constructed, giving that day's date with a midnight time
    ''' component.
    ''' </summary>
    Private m_projectDate As Date = System.DateTime.Today
    Private m_projectExecutePath As String = ""
    Private m_numberElements As Integer
    Private m_numberNodes As Integer
    Private m_numberTotalTimeSteps As Integer
    Private m_numberDynamicModels As Integer

    ''' <summary>
    ''' Unlike the project fields above, these three strings have no initializer, so they start as
    ''' Nothing rather than empty.
    ''' </summary>
    Private m_seismicExecutablePath As String
    Private m_seismicExecutableSolver As String
    Private m_seismicAnalysisControl As String

#Region "Public Subs"

    ''' <summary>
    ''' Callers can inspect the project type through this property but cannot change it through this
    ''' class.
    ''' </summary>
    Public ReadOnly Property ProjectType() As SeismicProjectType
        Get
            Return Me.m_projectType
        End Get
    End Property

    Public Property ProjectName() As String
        Get
            Return Me.m_projectName
        End Get
        Set(ByVal value As String)
            Me.m_projectName = value
        End Set
    End Property


    Public Property ProjectPath() As String
        Get
            Return Me.m_projectPath
        End Get
        Set(ByVal value As String)
            Me.m_projectPath = value
        End Set
    End Property

    Public Property ProjectDescription() As String
        Get
            Return Me.m_projectDescription
        End Get
        Set(ByVal value As String)
            Me.m_projectDescription = value
        End Set
    End Property


    Public Property ProjectDate() As Date
        Get
            Return Me.m_projectDate
        End Get
        Set(ByVal value As Date)
            Me.m_projectDate = value
        End Set
    End Property

    Public Property ProjectExecutePath() As String
        Get
            Return Me.m_projectExecutePath
        End Get
        Set(ByVal value As String)
            Me.m_projectExecutePath = value
        End Set
    End Property


    Public Property SeismicExecutablePath() As String
        Get
            Return Me.m_seismicExecutablePath
        End Get
        Set(ByVal value As String)
            Me.m_seismicExecutablePath = value
        End Set
    End Property

    Public Property SeismicExecutableSolver() As String
        Get
            Return Me.m_seismicExecutableSolver
        End Get
        Set(ByVal value As String)
            Me.m_seismicExecutableSolver = value
        End Set
    End Property

    Public Property SeismicAnalysisControl() As String
        Get
            Return Me.m_seismicAnalysisControl
        End Get
        Set(ByVal value As String)
            Me.m_seismicAnalysisControl = value
        End Set
    End Property

#End Region

End Class
End Namespace
