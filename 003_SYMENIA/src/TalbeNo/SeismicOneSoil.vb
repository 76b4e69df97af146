' Describes one soil material for the seismic model: total unit weight, Young's modulus and
' Poisson's ratio, together with identifiers that link it to a model and a soil, and a model type.
' Every field except ModelName starts from an initializer, so a new instance already has a
' three-parameter "LE" setup with identifiers of -1. Callers override what they need through the
' properties.
Namespace TalbeNo
<Serializable()> Public Class SeismicOneSoil

    ''' <summary>
    ''' The defaults are a unit weight of 20, a modulus of 100000 and a ratio of 0.3; no units are
    ''' recorded in this class.
    ''' </summary>
    Private m_totalUnitWeight As Double = 20.0
    Private m_YoungsModulus As Double = 100000.0
    Private m_PoissonsRatio As Double = 0.3
    ''' <summary>
    ''' The three identifiers start at -1, which differs from any index of zero or more that a
    ''' caller may assign.
    ''' </summary>
    Private m_modelID As Integer = -1
    Private m_soilIndex As Integer = -1
    Private m_modelIndex As Integer = -1
    Private m_modelType As String = "LE"
    ''' <summary>
    ''' The default is 3; the sample models in SeismicSoilManager likewise pair type "LE" with 3.
    ''' </summary>
    Private m_numParameters As Integer = 3
    ''' <summary>
    ''' Has no initializer, so ModelName is Nothing until it is set.
    ''' </summary>
    Private m_modelName As String


#Region "Public Properties"

    Public Property TotalUnitWeight() As Double
        Get
            Return Me.m_totalUnitWeight
        End Get
        Set(ByVal value As Double)
            Me.m_totalUnitWeight = value
        End Set
    End Property


    Public Property YoungsModulus() As Double
        Get
            Return Me.m_YoungsModulus
        End Get
        Set(ByVal value As Double)
            Me.m_YoungsModulus = value
        End Set
    End Property


    Public Property PoissonsRatio() As Double
        Get
            Return Me.m_PoissonsRatio
        End Get
        Set(ByVal value As Double)
            Me.m_PoissonsRatio = value
        End Set
    End Property

    Public Property ModelID() As Integer
        Get
            Return Me.m_modelID
        End Get
        Set(ByVal value As Integer)
            Me.m_modelID = value
        End Set
    End Property


    Public Property SoilIndex() As Integer
        Get
            Return Me.m_soilIndex
        End Get
        Set(ByVal value As Integer)
            Me.m_soilIndex = value
        End Set
    End Property

    Public Property ModelIndex() As Integer
        Get
            Return Me.m_modelIndex
        End Get
        Set(ByVal value As Integer)
            Me.m_modelIndex = value
        End Set
    End Property

    Public Property ModelType() As String
        Get
            Return Me.m_modelType
        End Get
        Set(ByVal value As String)
            Me.m_modelType = value
        End Set
    End Property


    Public Property NumParameters() As Integer
        Get
            Return Me.m_numParameters
        End Get
        Set(ByVal value As Integer)
            Me.m_numParameters = value
        End Set
    End Property

    Public Property ModelName() As String
        Get
            Return Me.m_modelName
        End Get
        Set(ByVal value As String)
            Me.m_modelName = value
        End Set
    End Property

#End Region

End Class
End Namespace
