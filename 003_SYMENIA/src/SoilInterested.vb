' Describes one chosen soil, keyed by its GUID and ID. It carries a texture name, a sand, silt and
' clay percentage label, saturated conductivity and counts of lab data points. The three-argument
' constructor fills these from the database through a singleton controller and picks USCS or USDA
' columns from the texture standard, so that standard has to be set before the lookup runs. The
' two-argument constructor leaves every other field at its default. After construction, every
' value except the GUID and ID can be overwritten through properties.
Imports NLog

Public Class SoilInterested
    'Very important for soil picking. Store information common to both peltatra and seep/w.
    Private _SoilGUID As Guid = Guid.Empty
    Private _SoilID As String = ""
    Private _ProjectLevel As String = ""
    Private _TextureStandard As String = ""
    Private _TextureName As String = ""
    Private _Percentages As String = "" 'This is good for displaying purpose. For example. "50%_50%_0%"
    Private _k As Boolean = False
    Private _ksat As Double = 0
    Private _SWCC_point As Integer = 0
    Private _ksat_point As Integer = 0
    Private percent_Sand As Double = 0
    Private percent_Clay As Double = 0
    Private percent_Silt As Double = 0
    ''' <summary>
    ''' One logger is shared by all instances and records failed soil lookups.
    ''' </summary>
    Private Shared ReadOnly logger As Logger = LogManager.GetCurrentClassLogger()

    Public Sub New(ByVal sGUID As Guid, ByVal sID As String)
        _SoilGUID = sGUID
        _SoilID = sID
    End Sub

    Public Sub New(ByVal sGUID As Guid, ByVal sID As String, ByVal sTextureStand As String)
        _SoilGUID = sGUID
        _SoilID = sID
        _TextureStandard = sTextureStand
        ' fillData reads _TextureStandard to choose its columns, so it has to run after that field
        ' is assigned.
        fillData()
    End Sub
    ''' <summary>
    ''' Runs five queries in order: classification, grain size, permeability and two lab-data
    ''' counts. Any exception stops the remaining queries and is only logged. Fields read before the
    ''' failure keep their values, and the rest stay at their defaults.
    ''' </summary>
    Private Sub fillData()
        Try
            Dim dt As DataTable = RenleLor5.DBController.Instance().GetClassification(_SoilGUID)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' Only the exact text USCS selects the USCS columns. Any other standard, including
                ' an empty one, uses the USDA columns.
                If _TextureStandard = "USCS" Then
                    _TextureName = RenleLor5.DBController.convertDBString(dt.Rows(0).Item("USCS_Texture"))
                Else
                    _TextureName = RenleLor5.DBController.convertDBString(dt.Rows(0).Item("USDA_Texture"))
                End If
            End If
            dt = RenleLor5.DBController.Instance().GetGSdistribution(_SoilGUID)
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                If _TextureStandard = "USCS" Then  'Notice. Check StandardsData for more standards when more standards are added.
                    percent_Sand = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("USCS_Percent_Sand"))
                    percent_Silt = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("USCS_Percent_Silt"))
                    percent_Clay = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("USCS_Percent_Clay"))
                Else
                    percent_Sand = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("USDA_Percent_Sand"))
                    percent_Silt = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("USDA_Percent_Silt"))
                    percent_Clay = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("USDA_Percent_Clay"))

                End If
            End If
            ' The label is built even when no grain-size rows were found, in which case it reads
            ' 0%_0%_0%. With sand 0.5, silt 0.5 and clay 0 it reads 50%_50%_0%.
            _Percentages = perStr(percent_Sand) + "_" + perStr(percent_Silt) + "_" + perStr(percent_Clay)
            dt = RenleLor5.DBController.Instance().GetUnSaturatedPermeability(_SoilGUID)

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                ' _k records that permeability rows exist. _ksat is read only in that case and
                ' otherwise stays 0.
                _k = True
                _ksat = RenleLor5.DBController.convertDBDouble(dt.Rows(0).Item("Laboratory_ksat"))
            End If
            ' Each count comes from the Count column of the first row returned by its query.
            dt = RenleLor5.DBController.Instance().countSWCCLabData(_SoilGUID)
            _SWCC_point = RenleLor5.DBController.convertDBInteger(dt.Rows(0).Item("Count"))
            dt = RenleLor5.DBController.Instance().countKsatLabData(_SoilGUID)
            _ksat_point = RenleLor5.DBController.convertDBInteger(dt.Rows(0).Item("Count"))


        Catch ex As Exception
            logger.Error(ex, "Reading soil data failed for soil {0}", _SoilGUID)
        End Try

    End Sub
    ''' <summary>
    ''' Formats a fraction as a whole percent: 0.5 gives 50% and 0.333 gives 33%. NaN gives 0%.
    ''' </summary>
    Private Function perStr(ByVal theValue As Double) As String
        Dim retValue As String = "0%"
        If Not Double.IsNaN(theValue) Then
            retValue = String.Format("{0:F0}", theValue * 100) + "%"
        End If

        Return retValue
    End Function

    Public ReadOnly Property SoilGUID() As Guid
        Get
            Return _SoilGUID
        End Get
    End Property

    Public ReadOnly Property SoilID() As String
        Get
            Return _SoilID
        End Get
    End Property

    Public Property ProjectLevel() As String
        Get
            Return _ProjectLevel
        End Get
        Set(ByVal value As String)
            _ProjectLevel = value
        End Set
    End Property


    Public Property TextureStandard() As String
        Get
            Return _TextureStandard
        End Get
        Set(ByVal value As String)
            _TextureStandard = value
        End Set
    End Property


    Public Property TextureName() As String
        Get
            Return _TextureName
        End Get
        Set(ByVal value As String)
            _TextureName = value
        End Set
    End Property


    Public Property Percentages() As String
        Get
            Return _Percentages
        End Get
        Set(ByVal value As String)
            _Percentages = value
        End Set
    End Property


    Public Property k() As Boolean
        Get
            Return _k
        End Get
        Set(ByVal value As Boolean)
            _k = value
        End Set
    End Property


    Public Property ksat() As Double
        Get
            Return _ksat
        End Get
        Set(ByVal value As Double)
            _ksat = value
        End Set
    End Property


    Public Property SWCCPoint() As Integer
        Get
            Return _SWCC_point
        End Get
        Set(ByVal value As Integer)
            _SWCC_point = value
        End Set
    End Property

    Public Property ksatPoint() As Integer
        Get
            Return _ksat_point
        End Get
        Set(ByVal value As Integer)
            _ksat_point = value
        End Set
    End Property
End Class
