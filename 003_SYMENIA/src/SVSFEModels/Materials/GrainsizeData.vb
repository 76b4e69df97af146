' Holds one grain-size record of a soil: a sieve number, particle diameter, percent passing,
' weights and a data-type label, tied to a soil by GUID and ID. Values are set through plain
' properties or pulled from the database by loadDBValues, which looks up rows by SoilGUID. So
' SoilGUID has to be set, through the two-argument constructor or the property, before loading.
Imports SYMENIA.RenleLor5
Imports SYMENIA.SVSFEModels.Materials
Namespace SVSFEModels.Materials
<Serializable()>
Public Class GrainsizeData

    ''' <summary>
    ''' The lookup key for loadDBValues; a soil can also be identified by the separate SoilID
    ''' string.
    ''' </summary>
    Private _soilGUID As Guid
    Private _SoilID As String
    Private _particleDiameter As Double
    Private _percentPassing As Double
    Private _weightRetained As Double
    Private _cumulativeWeight As Double
    Private _sieveNo As String
    Private _dataType As String

    Public Sub New()
        ''Blank constrcutor for serialization
    End Sub


    ''' <summary>
    ''' Sets only the identity; the other values stay at their defaults (0 for the doubles, Nothing
    ''' for the strings) until they are set or loaded.
    ''' </summary>
    Public Sub New(sGUID As Guid, sID As String)
        _soilGUID = sGUID
        _SoilID = sID

    End Sub

    Public Property SoilGUID() As Guid
        Get
            Return _soilGUID
        End Get
        Set(value As Guid)
            _soilGUID = value
        End Set
    End Property

    Public Property SoilID() As String
        Get
            Return _SoilID
        End Get
        Set(value As String)
            _SoilID = value
        End Set
    End Property

    Public Property ParticleDiameter() As Double
        Get
            Return _particleDiameter
        End Get
        Set(value As Double)
            _particleDiameter = value
        End Set
    End Property

    Public Property PercentPassing() As Double
        Get
            Return _percentPassing
        End Get
        Set(value As Double)
            _percentPassing = value
        End Set
    End Property

    Public Property WeightRetained() As Double
        Get
            Return _weightRetained
        End Get
        Set(value As Double)
            _weightRetained = value
        End Set
    End Property

    Public Property CumulativeWeight() As Double
        Get
            Return _cumulativeWeight
        End Get
        Set(value As Double)
            _cumulativeWeight = value
        End Set
    End Property

    Public Property SieveNo() As String
        Get
            Return _sieveNo
        End Get
        Set(value As String)
            _sieveNo = value
        End Set
    End Property

    Public Property DataType() As String
        Get
            Return _dataType
        End Get
        Set(value As String)
            _dataType = value
        End Set
    End Property

    ''' <summary>
    ''' Returns True only when the query yields at least one row, and then copies only the first
    ''' row. WeightRetained and CumulativeWeight are not read and keep their current values. A
    ''' missing table, an empty table or any exception gives False. After an exception, properties
    ''' assigned before the failing read keep their new values.
    ''' </summary>
    Public Function loadDBValues() As Boolean
        Try
            Dim gsInfo As DataTable = DBController.Instance().GetGSDataset(SoilGUID)

            If gsInfo Is Nothing Then
                Return False
            End If

            If gsInfo.Rows.Count > 0 Then
                ' SoilID is replaced by the stored value, even if the constructor set it.
                SoilID = DBController.convertDBString(gsInfo.Rows(0)("Soil_Id"))
                SieveNo = DBController.convertDBString(gsInfo.Rows(0)("Sieve_No"))
                ParticleDiameter= DBController.convertDBDouble(gsInfo.Rows(0)("Particle_Diameter"))
                PercentPassing  = DBController.convertDBDouble(gsInfo.Rows(0)("Percent_Passing"))
                DataType = DBController.convertDBString(gsInfo.Rows(0)("DataType"))
                Return True
            End If

            Return False
        Catch ex As Exception

        End Try
        Return False
    End Function

End Class
End Namespace
