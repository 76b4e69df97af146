Imports SYMENIA.SYMENIAUtilities

Namespace RenleLor5
''' <summary>
''' One row of SV5_Projects
''' </summary>
<Serializable>
Public Class SV5OneProject
    ''' <summary>
    ''' Each field holds one column of a project row; text fields start empty and Start_Date starts
    ''' at the current day, so a new object has no null strings.
    ''' </summary>
    Public Project_GUID As Guid = Guid.Empty
    Public Project_ID As String = ""
    Public Project_Name As String = ""
    Public Start_Date As Date = Date.Today
    Public Description As String = ""
    Public Company As String = ""
    Public Address As String = ""
    Public City As String = ""
    Public Province As String = ""
    Public Country As String = ""
    Public Project_Folder As String = ""
    Public Project_Level As String = ""
End Class

''' <summary>
''' One row of SV5_Stations
''' </summary>
<Serializable>
Public Class SV5OneStation
    ''' <summary>
    ''' StationGUID starts as Guid.Empty until it is set through the constructor or directly;
    ''' LoadFromDB searches by this value.
    ''' </summary>
    Public StationGUID As Guid = Guid.Empty
    Public StationID As String = ""
    Public StationType As Integer = 0
    Public Station_X As Double
    Public Station_Y As Double
    Public Station_Elevation As Double
    Public Station_TOC As Double
    Public Station_Total_Depth As Double
    Public Station_DepthToBedrock As Double
    Public Station_pda_guide As String = ""
    ''' <summary>
    ''' Both date fields take the time at which the object is created, so a new station has a stamp
    ''' before anything is saved.
    ''' </summary>
    Public Station_user_stamp As Date = Date.Now
    Public Station_photo As String = ""
    Public Station_purpose As String = ""
    Public Station_location_name As String = ""
    Public Station_location_description As String = ""
    Public Station_well_owner As String = ""
    Public Station_Address As String = ""
    Public Station_city As String = ""
    Public Station_Country As String = ""
    Public Station_province As String = ""
    Public Station_zip As String = ""
    Public Station_Installation_Date As Date = Date.Now
    Public Station_status As String = ""

    Public Sub New()
    End Sub

    Public Sub New(sGUID As Guid)
        StationGUID = sGUID
    End Sub

    ''' <summary>
    ''' Fills the station from the soils database by its GUID; False when there is no such station
    ''' </summary>
    Public Function LoadFromDB() As Boolean
        ' Uses SQLprovider.GetOneStation, so the column names read below must match that query.
        Dim dt As DataTable = DBController.Instance.DBSelect(SQLprovider.GetOneStation(StationGUID))
        ' On no result, returns False and leaves every field with its earlier value.
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return False
        ' Only the first row is used. StationGUID is not reassigned, because it is the value that
        ' was searched for.
        Dim r As DataRow = dt.Rows(0)
        StationID = DBController.convertDBString(r("Station_Id"))
        Station_X = DBController.convertDBDouble(r("Station_X"))
        Station_Y = DBController.convertDBDouble(r("Station_Y"))
        Station_Elevation = DBController.convertDBDouble(r("Station_Elevation"))
        Station_TOC = DBController.convertDBDouble(r("Station_TOC"))
        Station_Total_Depth = DBController.convertDBDouble(r("Station_Total_Depth"))
        StationType = DBController.convertDBInteger(r("Station_Type"))
        Station_DepthToBedrock = DBController.convertDBDouble(r("Station_DepthToBedrock"))
        Station_pda_guide = DBController.convertDBString(r("Station_pda_guide"))
        Station_user_stamp = DBController.convertDBDate(r("Station_user_stamp"))
        Station_photo = DBController.convertDBString(r("Station_photo"))
        Station_purpose = DBController.convertDBString(r("Station_purpose"))
        Station_location_name = DBController.convertDBString(r("Station_location_name"))
        Station_location_description = DBController.convertDBString(r("Station_location_description"))
        Station_well_owner = DBController.convertDBString(r("Station_well_owner"))
        Station_Address = DBController.convertDBString(r("Station_Address"))
        Station_city = DBController.convertDBString(r("Station_city"))
        Station_Country = DBController.convertDBString(r("Station_Country"))
        Station_province = DBController.convertDBString(r("Station_province"))
        Station_zip = DBController.convertDBString(r("Station_zip"))
        Station_Installation_Date = DBController.convertDBDate(r("Station_Installation_Date"))
        Station_status = DBController.convertDBString(r("Station_status"))
        Return True
    End Function
End Class

''' <summary>
''' Projects of the soils database, each with its soils
''' </summary>
<Serializable>
Public Class SV5ProjectAndSoil
    ''' <summary>
    ''' Starts as an empty list, so callers can add projects without creating it first.
    ''' </summary>
    Public ProjectLists As New List(Of SV5OneProject)
End Class
End Namespace
