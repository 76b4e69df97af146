' Describes the output for one mesh point: its index, its X, Y and Z coordinates, a render file
' name and directory, and a list of variable descriptions. The constructor creates an empty list.
' SetAllVariables fills that list with six displacement, velocity and acceleration entries.
Imports Newtonsoft.Json

Namespace TalbeNo
<Serializable()> Public Class SeismicPointResults

    Private strRenderFilename As String
    Private strRenderFileDirectories As String
    ''' <summary>
    ''' Created in the constructor, so Variables is never Nothing on a new instance; the Variables
    ''' setter can still replace it with any list.
    ''' </summary>
    Private txtVariables As Generic.List(Of String)

    Private _Nodal_Index As Integer
    Property Nodal_Index() As Integer
        Get
            Return _Nodal_Index
        End Get
        Set(value As Integer)
            _Nodal_Index = value
        End Set
    End Property

    Private _Nodal_X As Double
    Property Nodal_X() As Double
        Get
            Return _Nodal_X
        End Get
        Set(value As Double)
            _Nodal_X = value
        End Set
    End Property

    Private _Nodal_Y As Double
    Property Nodal_Y() As Double
        Get
            Return _Nodal_Y
        End Get
        Set(value As Double)
            _Nodal_Y = value
        End Set
    End Property

    Private _Nodal_Z As Double
    Property Nodal_Z() As Double
        Get
            Return _Nodal_Z
        End Get
        Set(value As Double)
            _Nodal_Z = value
        End Set
    End Property

    Public Sub New()
        txtVariables = New Generic.List(Of String)
    End Sub

    Public Property RenderFilename() As String
        Get
            Return Me.strRenderFilename
        End Get
        Set(value As String)
            Me.strRenderFilename = value
        End Set
    End Property

    Public Property RenderFileDirectory() As String
        Get
            Return Me.strRenderFileDirectories
        End Get
        Set(value As String)
            Me.strRenderFileDirectories = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the field's own list object, so callers who add or remove entries change this
    ''' object's state.
    ''' </summary>
    Public Property Variables As Generic.List(Of String)
        Get
            Return Me.txtVariables
        End Get
        Set(value As Generic.List(Of String))
            Me.txtVariables = value
        End Set
    End Property

    ''' <summary>
    ''' Appends six entries, each a comma-separated line giving a symbol, a description, an SI unit
    ''' and a foot-based unit. The list is not cleared first, so a second call leaves twelve entries
    ''' with each one twice.
    ''' </summary>
    Public Sub SetAllVariables()
        txtVariables.Add("ux, horizontal displacement, (m), (ft)")
        txtVariables.Add("uy, vertical displacement, (m), (ft)")
        txtVariables.Add("vx, horizontal velocity, (m/s), (ft/s)")
        txtVariables.Add("vy, vertical velocity, (m/s), (ft/s)")
        txtVariables.Add("ax, horinzontal acceleration, (m/s/s), (ft/s/s)")
        txtVariables.Add("ay, vertical acceleration, (m/s/s), (ft/s/s)")
    End Sub

End Class

End Namespace
