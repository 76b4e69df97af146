Imports SYMENIA.CalroTec.Geometry
Imports System.Globalization
Imports System.IO.Compression
Imports System.IO
Imports System.Threading

Namespace CalroTec.Exporters

    ''' <summary>
    ''' Writes a Tecplot ASCII finite-element file: a TITLE line and a VARIABLES line taken from the
    ''' first zone, then, per zone, a ZONE line, one row of values per node and one row of node
    ''' indices per element.
    ''' </summary>
    Public Class ExportDATFile

        ' A Tecplot file can exist in 3 basic structures:
        ' A) A grid, whereby the variables exist in the nodes.  The elements denote adjacnecny of the nodes.
        ' B) An edge, wherein the variable defnitions exists at a the edge center.
        ' C) A surface, whereby the variable defnitions existin the element centers, such as mesh.


        'Title
        'Zones(Timesteps)
        'Variable List()
        'Node Data(), Elements And Adjacency Array() (Mesh or grid)
        'Surface Data

#Region "Class Definitions"

        'Developers Note:  A Triangular Surface has a node count of 3 and an element node count of 3.

        'Triangular Surface ZONE N = L, E=M, ET=TRIANGLE, F=FEPOINT
        '<x1><y1><f(x1,y1)>
        '. . .
        '<xL><yL><f(xL,yL)>
        '<n11><n12><n13>
        '. . .
        '<nM1><nM2><nM3>

        'Quadralateral Surface ZONE N = L, E=M, ET=QUADRILATERAL, F=FEPOINT
        '<x1><y1><f(x1,y1)>
        '. . .
        '<xL><yL><f(xL,yL)>
        '<n11><n12><n13><n14>
        '. . .
        '<nM1><nM2><nM3><nM4>

        'Brick Surface ZONE N = L, E=M, ET=BRICK, F=FEPOINT
        '<x1><y1><z1><f(x1,y1,z1)>
        '. . .
        '<xL><yL><zL><f(xL,yL,zL)>
        '<n11><n12><n13><n14><n15><n16><n17><n18>
        '. . .
        '<nM1><nM2><nM3><nM4><nM5><nM6><nM7><nM8>

#End Region

#Region "Data Members"

        Public Event ExportProgress(ByVal percent As Integer)
        Public Event ExportComplete(ByVal success As Boolean)

        Private _abort As Boolean = False

        Private _title As String
        Private _zones As List(Of Zoned) = Nothing
        Private _surfaceIDLookup As List(Of List(Of Integer)) = Nothing

        Private _stripBlankVarData As Boolean = False

#End Region

#Region "Propeties"

        ''' <summary>
        ''' The barriers make a flag set on another thread visible here. This exporter reads it only
        ''' after writing ends, and Write clears it on entry.
        ''' </summary>
        Public Property Abort() As Boolean
            Get
                Dim aborted As Boolean = _abort
                Thread.MemoryBarrier()
                Return aborted
            End Get
            Set(ByVal value As Boolean)
                Thread.MemoryBarrier()
                _abort = value
            End Set
        End Property

#End Region

#Region "Constructors"

        Public Sub New(ByVal title As String, ByVal zones As List(Of Zoned))

            _title = title
            _zones = zones

        End Sub

        Public Sub New(ByVal title As String, ByVal zones As List(Of Zoned), ByVal stripBlankVarData As Boolean)

            _title = title
            _zones = zones
            _stripBlankVarData = stripBlankVarData

        End Sub
        Public Sub New(ByVal title As String, ByVal zones As List(Of Zoned), ByVal surfaceIDLookup As List(Of List(Of Integer)))

            _title = title
            _zones = zones
            _surfaceIDLookup = surfaceIDLookup

        End Sub

#End Region

#Region "-Methods-"

        ''' <summary>
        ''' Closing the writer at the end of Write also closes this stream.
        ''' </summary>
        Public Sub Write(ByVal data As MemoryStream)
            Dim path As New StreamWriter(data)
            Write(path)
        End Sub 'Write

        Public Sub Write(ByVal fileName As String)
            Dim path As New StreamWriter(fileName)
            Write(path)

            ' The writer is already closed at this point, so a file completed while Abort was set
            ' can be deleted.
            If Abort = True Then
                If File.Exists(fileName) Then File.Delete(fileName)
            End If
        End Sub 'Write

        Private Sub Write(ByVal sw As StreamWriter)

            Dim curCulture As CultureInfo = Nothing
            Dim backupCulture As CultureInfo

            Try
                Abort = False

                RaiseEvent ExportProgress(0)

                curCulture = CultureInfo.CurrentCulture
                ' The clone keeps the user's culture but gets a culture-independent
                ' NumberFormatInfo, so values write as "1.5", never "1,5". The original culture is
                ' restored in Finally.
                backupCulture = CType(Threading.Thread.CurrentThread.CurrentCulture.Clone(), CultureInfo)
                backupCulture.NumberFormat = New NumberFormatInfo
                Threading.Thread.CurrentThread.CurrentCulture = backupCulture

                WriteHeader(sw)
                WriteZones(sw)

            Catch ex As Exception
                Abort = True
                MessageBox.Show(ex.ToString, GlobalSettings.Language.Translate("TR_ExportToDXF"),
                                 MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally

                If sw IsNot Nothing Then
                    sw.Close()
                End If

                ' restore the original CultureInfo
                If curCulture IsNot Nothing Then Threading.Thread.CurrentThread.CurrentCulture = curCulture
                RaiseEvent ExportComplete(Not Abort)
            End Try

        End Sub 'Write

        ''' <summary>
        ''' Names come from the first zone only. An empty zone list throws here, and the exception
        ''' ends in the message box.
        ''' </summary>
        Private Sub WriteHeader(ByVal sw As StreamWriter)

            sw.WriteLine("TITLE=" & Chr(34) & _title & Chr(34))

            sw.Write("VARIABLES=")

            Dim wroteName As Boolean = False
            For v As Integer = 0 To _zones(0).Variables.Count - 1
                If _stripBlankVarData = True AndAlso _zones(0).Variables(v) = "" Then Continue For
                If wroteName Then sw.Write(",")
                wroteName = True
                sw.Write(Chr(34) & _zones(0).Variables(v) & Chr(34))
            Next

            sw.WriteLine()

        End Sub

        Private Sub WriteZones(ByVal sw As StreamWriter)

            Dim surfaceIndex As Integer = -1

            For Each zone In _zones

                surfaceIndex = surfaceIndex + 1

                sw.WriteLine("ZONE N=" & CStr(zone.NodeCount) & " E=" & CStr(zone.ElementCount) & " ET=" & zone.ElementType.ToString & " F=FEPOINT" & " T=" & Chr(34) & zone.FullTitle & Chr(34))

                'Write the nodal data
                For i As Integer = 0 To zone.NodeCount - 1

                    For j As Integer = 0 To zone.Variables.Count - 1
                        ' Blank columns are judged by the first zone's names for every zone, so
                        ' all zones need the same variable layout.
                        If _stripBlankVarData = True AndAlso _zones(0).Variables(j) = "" Then Continue For
                        sw.Write(zone.Datum(i, j).ToString & " ")
                    Next

                    sw.WriteLine()
                Next

                'Write the element data
                For i As Integer = 0 To zone.ElementCount - 1

                    For j As Integer = 0 To zone.ElementNodeCount - 1
                        ' Tecplot connectivity is 1-based while Node is 0-based, so node 0 is
                        ' written as 1.
                        Dim nodeID As Integer = zone.Node(i, j) + 1
                        sw.Write(nodeID.ToString() & " ")
                    Next
                    ' The lookup is indexed by zone order and holds four values per element:
                    ' element 2 uses items 8 to 11. Each list therefore needs at least 4 ×
                    ' ElementCount entries.
                    If _surfaceIDLookup IsNot Nothing Then
                        sw.Write(": ")
                        sw.Write(_surfaceIDLookup(surfaceIndex).Item(i * 4 + 0))
                        sw.Write(" ")
                        sw.Write(_surfaceIDLookup(surfaceIndex).Item(i * 4 + 1))
                        sw.Write(" ")
                        sw.Write(_surfaceIDLookup(surfaceIndex).Item(i * 4 + 2))
                        sw.Write(" ")
                        sw.Write(_surfaceIDLookup(surfaceIndex).Item(i * 4 + 3))
                    End If
                    sw.WriteLine()
                Next

            Next

        End Sub

#End Region

    End Class

End Namespace
