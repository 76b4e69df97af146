' Holds a station's position as degrees, minutes, seconds and a direction word per axis, and turns
' each axis into signed decimal degrees through DMS2Decimal. Load fills those fields from the
' first row of the table returned for the station GUID, which is fixed by the constructor or
' copied from another instance. The map methods build static map image URLs from coordinates the
' caller passes, not from the fields, and download them into a Bitmap through one shared temp
' file. GISMapGenerator builds the Google and Bing URL pieces separately, so a caller joins base,
' markers and key. Failures are shown in a message box and returned as Nothing.
Option Explicit On

Imports System.Drawing
Imports System.IO
Imports System.Math
Imports SYMENIA.SYMENIAUtilities.Miscelllaneous
Imports SYMENIA.RenleLor5.DBController
Imports SYMENIA.SVSFEModels.Materials
Imports SYMENIA.SYMENIAController

Namespace SVSFEModels.Materials

    <Serializable()> _
    Public Class GISLocation
        Implements AcceptsVisitors

        ''' <summary>
        ''' Station key used by Load; it is set only by the GUID constructor or by MemberCopy, and
        ''' stays Guid.Empty otherwise.
        ''' </summary>
        Private _StationGUID As Guid = Guid.Empty
        Public Property LatDegree As Double = 0
        Public Property LatMin As Double = 0
        Public Property LatSec As Double = 0
        ''' <summary>
        ''' Direction words are compared case-insensitively in DMS2Decimal; only "south" and "west"
        ''' make the value negative, and any other text keeps it positive.
        ''' </summary>
        Public Property LatDir As String = "North"
        Public Property LongDegree As Double = 0
        Public Property LongMin As Double = 0
        Public Property LongSec As Double = 0
        Public Property LongDir As String = "East"

        Public Sub New()

        End Sub

        Public Sub New(ByVal sGUID As Guid)
            _StationGUID = sGUID
        End Sub

        ''' <summary>
        ''' Copy constructor: every field, including the station GUID, is taken from aGIS.
        ''' </summary>
        Public Sub New(ByVal aGIS As GISLocation)
            MemberCopy(aGIS)
        End Sub
        Public ReadOnly Property StationGUID As Guid
            Get
                Return _StationGUID
            End Get
        End Property


        ''' <summary>
        ''' Takes Object but casts to GISLocation, so any other type throws InvalidCastException.
        ''' </summary>
        Private Sub MemberCopy(ByVal obj As Object)
            Dim aGIS As GISLocation = CType(obj, GISLocation)
            _StationGUID = aGIS._StationGUID
            LatDegree = aGIS.LatDegree
            LatDir = aGIS.LatDir
            LatMin = aGIS.LatMin
            LatSec = aGIS.LatSec
            LongDegree = aGIS.LongDegree
            LongDir = aGIS.LongDir
            LongMin = aGIS.LongMin
            LongSec = aGIS.LongSec
        End Sub
        ''' <summary>
        ''' Adds minutes and seconds as fractions of a degree: 10°30'36" West gives 10 + (30*60 +
        ''' 36)/3600 = 10.51, then is negated to -10.51.
        ''' </summary>
        Private Function DMS2Decimal(ByVal Degree As Double, ByVal Min As Double, ByVal Sec As Double, ByVal direction As String) As Double
            Dim dRtn As Double = Degree + (Min * 60.0 + Sec) / 3600
            If direction.ToLower = "west" OrElse direction.ToLower = "south" Then dRtn = -dRtn
            Return dRtn
        End Function

        Public ReadOnly Property Latitude As Double
            Get
                Return DMS2Decimal(LatDegree, LatMin, LatSec, LatDir)
            End Get
        End Property

        Public ReadOnly Property Longtitude As Double
            Get
                Return DMS2Decimal(LongDegree, LongMin, LongSec, LongDir)
            End Get
        End Property

        Public Sub Load()
            Dim dt As DataTable = Instance.GetSoilLocation(StationGUID)

            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                With dt.Rows(0)
                    LatDegree = toDouble(.Item("LatDegree"))
                    LatMin = toDouble(.Item("LatMinute"))
                    LatSec = toDouble(.Item("LatSecond"))
                    LatDir = CStr(.Item("LatDirection"))
                    LongDegree = toDouble(.Item("LongDegree"))
                    LongMin = toDouble(.Item("LongMinute"))
                    LongSec = toDouble(.Item("LongSecond"))
                    LongDir = CStr(.Item("LongDirection"))
                End With
            End If
        End Sub
        ''' <summary>
        ''' Returns 0 for Nothing, DBNull or any value IsNumeric rejects, otherwise the CDbl
        ''' conversion.
        ''' </summary>
        Public Function toDouble(ByVal dbVal As Object) As Double
            If dbVal IsNot Nothing And IsNumeric(dbVal) Then
                Return CDbl(dbVal)
            Else
                Return 0
            End If
        End Function
        Public Function GenerateGMapURL(ByVal Longitude As Double, ByVal latitude As Double, ByVal maptype As String, ByVal zoom As Integer, ByVal width As Integer, ByVal height As Integer, ByVal blnPath As Boolean) As String
            Try
                Dim url As String = ""
                ' The center puts latitude before longitude, each with six decimals, so 1.5 and 2
                ' give center=1.500000,2.000000.
                Dim baseurl As String = "http://maps.googleapis.com/maps/api/staticmap?center=" & String.Format("{0:F6}", latitude) & "," & String.Format("{0:F6}", Longitude)
                Dim zoomlevel As String = "&zoom=" & zoom
                Dim mapsize As String = "&size=" & width & "x" & height
                ' A zero or negative width or height falls back to a 640x640 image.
                If width < 1 OrElse height < 1 Then
                    mapsize = "&size=640x640"
                End If
                Dim mapType1 As String = "&maptype=" & maptype
                Dim path As String = "&path=color:red|weight:5"
                Dim Markers As String = "&markers=color:red|label:A|" & String.Format("{0:F6}", latitude) & "," & String.Format("{0:F6}", Longitude)

                url = baseurl & mapsize
                ' Zoom is added only when positive and the map type only when non-empty; the
                ' marker labelled A at the center is always added, and the red path only when
                ' blnPath is set.
                If zoom > 0 Then url &= zoomlevel
                If maptype <> "" Then url &= mapType1
                url &= Markers
                If blnPath Then url &= path
                url &= "&format=jpg&sensor=false"
                'end of google maps URL code
                Return url
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), "GIS", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End Try

        End Function

        Public Function LoadGMap(ByVal Longitude As Double, ByVal Latitude As Double, ByVal MapType As String, ByVal Zoom As Integer) As Bitmap
            Try

                ' Uses the same temp file name as GetMapFIle, so each download replaces the last.
                ' A Bitmap built from a file keeps that file open until disposed, so an earlier
                ' bitmap should be disposed before the next download.
                Dim saveFileName As String = Path.GetTempPath & "Mapfile.jpg"
                Dim Mapbmp As Bitmap = Nothing
                ' Requests a fixed 460x460 image without a path; a failed download leaves Mapbmp
                ' as Nothing.
                If DownloadOneFile_old(GenerateGMapURL(Longitude, Latitude, MapType, Zoom, 460, 460, False), saveFileName) Then
                    Try
                        Mapbmp = New Bitmap(saveFileName)
                    Catch emap As Exception
                        MessageBox.Show(emap.ToString(), "GIS", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
                Return Mapbmp
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), "GIS", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Hands this instance to the visitor's Visit call.
        ''' </summary>
        Public Sub Accept(ByVal visitor As Visitor) Implements AcceptsVisitors.Accept
            visitor.Visit(Me)
        End Sub
    End Class

    Public Class GISMapGenerator

        ''' <summary>
        ''' Downloads any prepared URL into the shared temp file and loads it; a failed download or
        ''' an unreadable image gives Nothing.
        ''' </summary>
        Public Shared Function GetMapFIle(ByVal url As String) As Bitmap
            Try

                Dim saveFileName As String = Path.GetTempPath & "Mapfile.jpg"
                Dim Mapbmp As Bitmap = Nothing
                If DownloadOneFile(url, saveFileName) Then
                    Try
                        Mapbmp = New Bitmap(saveFileName)
                    Catch emap As Exception
                        MessageBox.Show(emap.ToString(), "GIS", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                End If
                Return Mapbmp
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), "GIS", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End Try
        End Function

        Shared Function GenerateMapUrlBase_Google(ByVal cLongt As Double, ByVal cLat As Double) As String
            Try
                Dim url As String = ""
                ' The first argument is written first in center, then the second; zoom 10, size
                ' 640x640 and the satellite type are fixed.
                Dim baseurl As String = "http://maps.googleapis.com/maps/api/staticmap?center=" & String.Format("{0:F6}", cLongt) & "," & String.Format("{0:F6}", cLat)
                Dim zoomlevel As String = "&zoom=10"
                Dim mapsize As String = "&size=640x640"
                Dim mapType1 As String = "&maptype=satellite"

                url = baseurl & zoomlevel & mapsize & mapType1 & "&format=jpg&sensor=false"

                Return url
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), "GIS", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' coords is a flat list of pairs; each pair becomes "a,b%7C" (%7C is an encoded "|") and
        ''' the trailing "%7C" is cut off. Red, A and {1,2,3,4} give
        ''' "&amp;markers=color:red%7Clabel:A%7C1.000000,2.000000%7C3.000000,4.000000". An empty
        ''' list makes the Substring length negative and throws.
        ''' </summary>
        Shared Function GenerateMapMarker_Google(ByVal color As String, ByVal marker As String, ByVal coords As List(Of Double)) As String
            Dim Markers As String = "&markers=color:" & color & "%7Clabel:" & marker & "%7C"
            Dim tmpstr As String = ""
            For idx As Integer = 0 To CInt(coords.Count / 2) - 1
                tmpstr += String.Format("{0:F6}", coords(idx * 2)) & "," & String.Format("{0:F6}", coords(idx * 2 + 1)) & "%7C"
            Next
            Markers += tmpstr.Substring(0, tmpstr.Length - 3)

            Return Markers
        End Function
        Shared Function GenerateMapUrlBase_Bing(ByVal MapType As String, cLongt As Double, cLat As Double, SearchArea As Double) As String
            Try
                Dim url As String = ""
                Dim baseurl As String = "https://dev.virtualearth.net/REST/v1/Imagery/Map/AerialWithLabels?"
                Dim zoomlevel As String = "&zoomLevel=10"
                Dim mapsize As String = "&ms=960,720"
                ' The box half-sizes come from SearchArea: deltax = SearchArea*2/110.95 and deltay
                ' = |SearchArea*2/(111.314*cos(cLat))|, so SearchArea 5 at cLat 0 gives about
                ' 0.0901 and 0.0898.
                Dim real_x As Double = 111.314 * System.Math.Cos(Math.PI * cLat / 180)
                Dim deltax As Double = SearchArea * 2 / 110.95
                Dim deltay As Double = Math.Abs(SearchArea * 2 / real_x)
                ' mapArea is written as first-minus-deltax, second-minus-deltay,
                ' first-plus-deltax, second-plus-deltay around the center pair.
                Dim mapType1 As String = "&centerPoint=" & String.Format("{0:F6}", cLongt) & "," & String.Format("{0:F6}", cLat) _
                    & "&mapArea=" & String.Format("{0:F6}", (cLongt - deltax)) & "," & String.Format("{0:F6}", (cLat - deltay)) _
                    & "," & String.Format("{0:F6}", (cLongt + deltax)) & "," & String.Format("{0:F6}", (cLat + deltay))

                url = baseurl & zoomlevel & mapsize & "&format=jpeg" & mapType1

                Return url
            Catch ex As Exception
                MessageBox.Show(ex.ToString(), "GIS", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Each coordinate pair adds one "&amp;pp=a,b;marker;label" pushpin, so {1,2}, 3 and "A"
        ''' give "&amp;pp=1.000000,2.000000;3;A"; an empty list returns an empty string.
        ''' </summary>
        Shared Function GenerateMapMarker_Bing(ByVal marker As Integer, ByVal label As String, ByVal coords As List(Of Double)) As String
            Dim Markers As String = ""
            For idx As Integer = 0 To CInt(coords.Count / 2) - 1
                Markers += "&pp=" & String.Format("{0:F6}", coords(idx * 2)) & "," & String.Format("{0:F6}", coords(idx * 2 + 1)) & ";" & marker & ";" & label
            Next
            Return Markers
        End Function

        ''' <summary>
        ''' Supplies the key parameter that a caller appends to a Bing URL.
        ''' </summary>
        Shared Function GenerateMapKey_Bing() As String
            Dim apikey As String = "YOUR_BING_MAPS_KEY"
            Return "&key=" & apikey
        End Function

    End Class

End Namespace
