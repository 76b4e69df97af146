Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters
Imports System.Dynamic
Imports System.IO
Imports System.IO.Compression
Imports System.Net.Sockets
Imports System.Text

Namespace SensorNet

    ''' <summary>
    ''' Client for one TCP connection that carries JSON-RPC requests and responses. Connect must run
    ''' first, then normally Authenticate. Each public call sends one request and reads all of its
    ''' responses before returning. Every call shares the receive buffers, the scan state and reqId,
    ''' so calls must not overlap on one instance.
    ''' </summary>
    Public Class SenseMetrics
        Implements IDisposable

        Public Sub New(ByVal apiKey As String)
            Me.ApiKey = apiKey
        End Sub

        ''' <summary>
        ''' Read from the environment when the object is built, so it can be reassigned after
        ''' construction and before Connect.
        ''' </summary>
        Public Host As String = If(Environment.GetEnvironmentVariable("SENSORNET_HOST"), "app.sensemetrics.com")
        ''' <summary>
        ''' The environment value or the "4200" default is a string that is converted to Integer
        ''' during construction, so a non-numeric SENSORNET_PORT makes construction throw.
        ''' </summary>
        Public Port As Integer = If(Environment.GetEnvironmentVariable("SENSORNET_PORT"), "4200")
        Public ApiKey As String

        Private client As TcpClient
        Private netStream As NetworkStream
        Private netWriter As StreamWriter
        ''' <summary>
        ''' Holds the bytes of the latest network read, which recvBufReader decodes. Characters left
        ''' over after one message completes stay here for the next Receive call.
        ''' </summary>
        Private recvBuf As New MemoryStream()
        Private recvBufReader As New StreamReader(recvBuf, Encoding.UTF8, False)
        ''' <summary>
        ''' Collects the text of exactly one message. GetOneResponse deserializes it and then
        ''' empties it.
        ''' </summary>
        Private frameBuf As New MemoryStream()
        ''' <summary>
        ''' Read buffer for each network read, also used as the buffer size of the reader in
        ''' GetOneResponse.
        ''' </summary>
        Private recvPacket(32768 - 1) As Byte
        ''' <summary>
        ''' These three fields, bracketCount, inString and escaped, keep Receive's scan state
        ''' between calls, so a message split across several reads resumes where the last read
        ''' stopped.
        ''' </summary>
        Private bracketCount As Integer = 0
        Private inString As Boolean = False
        Private escaped As Boolean = False
        ''' <summary>
        ''' Id given to the next request. After a send it is one past the id that GetOneResponse
        ''' expects to see.
        ''' </summary>
        Private reqId As Integer = 0

        ''' <summary>
        ''' Sends the API key as params.code of the "authenticate" call.
        ''' </summary>
        <Serializable()>
        Public Class AuthRequest
            Inherits RpcRequest

            Public Sub New(ByVal apiKey As String)
                MyBase.method = "authenticate"
                params = New AuthParams With {.code = apiKey}
            End Sub

            <Serializable()>
            Public Structure AuthParams
                Public code As String
            End Structure

            Public Property params As AuthParams
        End Class

        <Serializable()>
        Public Class AuthResponseData
            Public time As DateTime
            Public USERNAME As String
        End Class

        <Serializable()>
        Public Class GetSensorsRequest
            Inherits RpcRequest

            Public Sub New()
                MyBase.method = "getSensors"
            End Sub

        End Class

        <Serializable()>
        Public Class Sensor
            Public id As String
            Public device As String
            Public [type] As String
            Public props As SensorProps
        End Class

        <Serializable()>
        Public Class SensorProps
            Public Name As String
            Public Location As Location
            Public Location_XYZ As Location
            Public ObservationCount As Integer
            Public Last_Observation As SensorObservation
            Public Accessible As Boolean
            Public Asleep As Boolean
            Public Node_ID As String
            Public Depth As Double
            Public Collar_Elevation As Double
        End Class

        <Serializable()>
        Public Class SensorObservation
            Public timestamp As DateTime
            Public sensorId As String
            Public values() As Double
        End Class

        <Serializable()>
        Public Class GetNodesRequest
            Inherits RpcRequest

            Public Sub New()
                MyBase.method = "getNodes"
            End Sub

        End Class

        <Serializable()>
        Public Class ThreadNode
            Public id As String
            Public props As ThreadNodeProps
        End Class

        <Serializable()>
        Public Class ThreadNodeProps
            Public Name As String
            Public Location As Location
            Public Accessible As Boolean
            Public Gateway As String
            Public Network_State As String
        End Class

        <Serializable()>
        Public Class GetMetricsRequest
            Inherits RpcRequest

            Public Sub New(ByVal ids As String())
                MyBase.method = "getMetrics"
                params = New GetMetricsParams With {.sensors = ids}
            End Sub

            <Serializable()>
            Public Structure GetMetricsParams
                Public sensors() As String
            End Structure

            Public params As GetMetricsParams
        End Class

        ''' <summary>
        ''' Either date may be Nothing to leave that bound out. Set dates are written in the format
        ''' chosen in SendRequest.
        ''' </summary>
        <Serializable()>
        Public Class GetDataRequest
            Inherits RpcRequest

            Public Sub New(ByVal sensor As String, ByVal metric As String, ByVal unit As String, ByVal startDate As Date?, ByVal endDate As Date?)
                MyBase.method = "getData"
                params = New GetDataParams With {.sensor = sensor, .metric = metric, .unit = unit, .startDate = startDate, .endDate = endDate}
            End Sub

            <Serializable()>
            Public Structure GetDataParams
                Public sensor As String
                Public metric As String
                Public unit As String
                Public startDate As Date?
                Public endDate As Date?
            End Structure

            Public params As GetDataParams
        End Class

        <Serializable()>
        Public Class RequestStatusResult
            Public requestStatus As String
        End Class

        ''' <summary>
        ''' One block of data streamed back after a getData request. Its data member is free-form,
        ''' so it is kept as an ExpandoObject. A result with a blank sensorId ends the stream in
        ''' GetData.
        ''' </summary>
        <Serializable()>
        Public Class SensorDataResult
            Public sensorId As String
            Public metric As String
            Public unit As String

            <JsonConverter(GetType(ExpandoObjectConverter))>
            Public data As Dynamic.ExpandoObject
        End Class

        <Serializable()>
        Public Class PingRequest
            Inherits RpcRequest

            Public Sub New(ByVal apiKey As String)
                MyBase.method = "time"
            End Sub
        End Class

        <Serializable()>
        Public Class TimeResponseData
            Public time As DateTime
        End Class

        <Serializable()>
        Public Class SaveFileRequest
            Inherits RpcRequest

            Public Sub New(ByVal id As String, ByVal data As String, ByVal size As Integer)
                MyBase.method = "saveFile"
                params = New SaveFileParams With {.id = id, .data = data, .size = size}
            End Sub

            ''' <summary>
            ''' Because id is skipped when it is Nothing, the first chunk of an upload carries no
            ''' id. The server's reply supplies the id that the following chunks use.
            ''' </summary>
            <Serializable()>
            Public Structure SaveFileParams
                <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
                Public id As String
                Public data As String
                Public size As Integer
            End Structure

            Public params As SaveFileParams
        End Class

        <Serializable()>
        Public Class SaveFileResponse
            Public id As String
            Public percent As String
        End Class

        <Serializable()>
        Public Class RemoveFileRequest
            Inherits RpcRequest

            Public Sub New(ByVal id As String)
                MyBase.method = "removeFile"
                params = New RemoveFileParams With {.id = id}
            End Sub

            <Serializable()>
            Public Structure RemoveFileParams
                Public id As String
            End Structure

            Public params As RemoveFileParams
        End Class

        <Serializable()>
        Public Class RemoveFileResponse
            Public id As String
        End Class

        <Serializable()>
        Public Class UpdateFileRequest
            Inherits RpcRequest

            Public Sub New(ByVal id As String, ByVal props As UpdateFileProps)
                MyBase.method = "updateFile"
                params = New UpdateFileParams With {.id = id, .props = props}
            End Sub

            <Serializable()>
            Public Structure UpdateFileParams
                Public id As String
                Public props As UpdateFileProps
            End Structure

            Public params As UpdateFileParams

            ''' <summary>
            ''' Nullable members are left Nothing when the caller has no value for them.
            ''' </summary>
            <Serializable()>
            Public Structure UpdateFileProps
                Public NAME As String
                Public [TYPE] As String
                Public DESCRIPTION As String
                Public ZERO_DATE As Date?
                Public PROJECTION_EPSG As Integer?
                Public UNIT As String
            End Structure
        End Class

        <Serializable()>
        Public Class UpdateFileResponse
            Public id As String
            Public percent As String
        End Class

        <Serializable()>
        Public Class GetFileRequest
            Inherits RpcRequest

            Public Sub New(ByVal id As String)
                MyBase.method = "getFile"
                params = New GetFileParams With {.id = id}
            End Sub

            <Serializable()>
            Public Structure GetFileParams
                Public id As String
            End Structure

            Public params As GetFileParams
        End Class

        ''' <summary>
        ''' One piece of a downloaded file. Here idx is the zero-based piece number and size is the
        ''' number of pieces, as GetFile's stop test reads them.
        ''' </summary>
        <Serializable()>
        Public Class GetFileResponse
            Public id As String
            Public idx As Integer
            Public data As String
            Public size As Integer
        End Class

        <Serializable()>
        Public Class FindFilesRequest
            Inherits RpcRequest

            Public Sub New(ByVal fileType As String)
                MyBase.method = "findFiles"
                params = New FindFilesParams With {.props = New FindFilesProp With {.[TYPE] = fileType}}
            End Sub

            <Serializable()>
            Public Structure FindFilesParams
                Public props As FindFilesProp
            End Structure

            Public params As FindFilesParams

            <Serializable()>
            Public Structure FindFilesProp
                Public [TYPE] As String
            End Structure
        End Class

        <Serializable()>
        Public Class FileMetaData
            Public id As String
            Public props As FileMetaDataProps
        End Class

        <Serializable()>
        Public Structure FileMetaDataProps
            Public name As String
            Public [type] As String
            Public projection_epsg As Integer
        End Structure

        ''' <summary>
        ''' Base of every request. SendRequest overwrites id before serializing, and jsonrpc is
        ''' always "2.0".
        ''' </summary>
        <Serializable()>
        Public MustInherit Class RpcRequest
            Public ReadOnly Property jsonrpc As String = "2.0"
            Public Property id As Integer
            Public Property method As String
        End Class

        ''' <summary>
        ''' Envelope of every reply. The result is read as T, and a non-null error makes
        ''' GetOneResponse throw instead of returning it.
        ''' </summary>
        <Serializable()>
        Public Class RpcResponse(Of T)
            Public ReadOnly Property jsonrpc As String
            Public Property id As Integer
            Public Property [error] As ErrorResponse
            Public Property result As T
        End Class

        <Serializable()>
        Public Class ErrorResponse
            Public Property code As Integer
            Public Property message As String
            <JsonConverter(GetType(ExpandoObjectConverter))>
            Public data As Dynamic.ExpandoObject
        End Class

        ''' <summary>
        ''' Carries the server's error code, or 1 when GetOneResponse sees a reply id it did not
        ''' expect.
        ''' </summary>
        <Serializable()>
        Public Class ResponseErrorException : Inherits Exception
            Public code As Integer
            Public Sub New(ByVal code As Integer, ByVal msg As String)
                MyBase.New(msg)
                Me.code = code
            End Sub
        End Class

        <Serializable()>
        Public Class Location
            Public [type] As String
            Public coordinates() As Double
        End Class

        ''' <summary>
        ''' Must complete before any request. The writer wraps the socket stream that Dispose later
        ''' closes.
        ''' </summary>
        Public Async Function Connect() As Task
            client = New TcpClient()
            Await client.ConnectAsync(Me.Host, Me.Port)
            Me.netStream = client.GetStream()
            Me.netWriter = New StreamWriter(netStream)
        End Function

        ''' <summary>
        ''' Returns the USERNAME from the server's reply.
        ''' </summary>
        Public Async Function Authenticate() As Task(Of String)
            Await SendRequest(New AuthRequest(ApiKey))
            Dim response = Await GetOneResponse(Of AuthResponseData)()
            Return response.USERNAME
        End Function

        Public Async Function GetSensors() As Task(Of Sensor())
            Await SendRequest(New GetSensorsRequest())
            Return Await GetOneResponse(Of Sensor())()
        End Function

        Public Async Function GetNodes() As Task(Of ThreadNode())
            Await SendRequest(New GetNodesRequest())
            Return Await GetOneResponse(Of ThreadNode())()
        End Function

        ''' <summary>
        ''' The sequence is copied to an array for the request. The reply's shape is not fixed, so
        ''' it comes back as an ExpandoObject.
        ''' </summary>
        Public Async Function GetMetrics(ByVal sensors As IEnumerable(Of String)) As Task(Of ExpandoObject)
            Await SendRequest(New GetMetricsRequest(sensors.ToArray()))
            Return Await GetOneResponse(Of ExpandoObject)()
        End Function

        ''' <summary>
        ''' getData replies first with a status, which must be "acknowledged". Several data results
        ''' then follow, all answering the same request id.
        ''' </summary>
        Public Async Function GetData(ByVal sensorId As String, ByVal metric As String, ByVal unit As String, ByVal startDate As Date?, ByVal endDate As Date?) As Task(Of IEnumerable(Of SensorDataResult))
            Await SendRequest(New GetDataRequest(sensorId, metric, unit, startDate, endDate))
            Dim status = Await GetOneResponse(Of RequestStatusResult)()
            If status.requestStatus <> "acknowledged" Then
                Throw New Exception("Unknown request status")
            End If

            Dim results As New List(Of SensorDataResult)()
            ' Reads results until one arrives with an empty or whitespace sensorId. That end
            ' marker is not added to the list.
            While True
                Dim result = Await GetOneResponse(Of SensorDataResult)()
                If String.IsNullOrWhiteSpace(result.sensorId) Then
                    Return results
                Else
                    results.Add(result)
                End If
            End While
        End Function

        Public Async Function Ping() As Task
            Await SendRequest(New PingRequest(Me.ApiKey))
            Dim response = Await GetOneResponse(Of TimeResponseData)()
        End Function

        ''' <summary>
        ''' Upload file data to SenseMetrics
        ''' </summary>
        ''' <param name="data">File data as byte array</param>
        ''' <param name="mediaType">File media type</param>
        ''' <returns>New file id</returns>
        Public Async Function UploadFileData(ByVal data() As Byte, ByVal mediaType As String) As Task(Of String)
            ' The payload is sent as a data URI, a media-type prefix followed by Base64 text, and
            ' GetFile strips the same kind of prefix on download.
            Dim dataUri As String = String.Format("data:{0};base64,", mediaType)
            Dim dataUriString As String = dataUri + Convert.ToBase64String(data)
            Dim fileId As String = Nothing

            ' The URI string is sent in chunks of 65536 characters. For a length of 100000,
            ' numChunks is 1, so the loop runs for idx 0 and 1, sending 65536 and then 34464
            ' characters.
            Dim chunk(65536 - 1) As Char
            Using reader As New StringReader(dataUriString)
                Dim numChunks As Integer = dataUriString.Length \ chunk.Length
                For idx As Integer = 0 To numChunks
                    Dim count As Integer = reader.Read(chunk, 0, chunk.Length)
                    Dim chunkString As String = New String(chunk, 0, count)

                    ' Every chunk carries the full URI length as size. The first one carries no
                    ' id, and later ones use the id returned by the previous reply.
                    Await SendRequest(New SaveFileRequest(fileId, chunkString, dataUriString.Length))
                    Dim response = Await GetOneResponse(Of SaveFileResponse)()
                    fileId = response.id
                Next
            End Using

            Return fileId
        End Function

        ''' <summary>
        ''' Create zip archive from the given list of file paths and upload it to SenseMetrics
        ''' </summary>
        ''' <param name="paths">File paths of files to include in the zip archive</param>
        ''' <returns>Id of newly uploaded file</returns>
        Public Async Function UploadFile(ByVal paths As IEnumerable(Of String)) As Task(Of String)
            ' GetTempFileName creates an empty file. It is deleted because ZipArchiveMode.Create
            ' cannot open a file that already exists.
            Dim zipPath As String = Path.GetTempFileName()
            If File.Exists(zipPath) Then
                File.Delete(zipPath)
            End If

            Using archive As ZipArchive = ZipFile.Open(zipPath, ZipArchiveMode.Create)
                For Each p As String In paths
                    ' Each entry is named by file name only, so folder structure is dropped and
                    ' files in different folders keep the same entry name.
                    ZipFileExtensions.CreateEntryFromFile(archive, p, Path.GetFileName(p))
                Next
            End Using

            ' The whole archive is read into memory and uploaded as application/zip. The temporary
            ' file is deleted only after the upload returns.
            Dim fileId As String = Await UploadFileData(File.ReadAllBytes(zipPath), "application/zip")
            File.Delete(zipPath)
            Return fileId
        End Function

        ''' <summary>
        ''' Remove File with given fileId
        ''' </summary>
        ''' <param name="fileId">File id of existing file</param>
        Public Async Function RemoveFile(ByVal fileId As String) As Task
            Await SendRequest(New RemoveFileRequest(fileId))
            Dim response = Await GetOneResponse(Of RemoveFileResponse)()
            Return
        End Function

        ''' <summary>
        ''' Update file meta data properties
        ''' </summary>
        ''' <param name="id">File id of existing file</param>
        ''' <param name="name">Descriptive name</param>
        ''' <param name="fileType">File type</param>
        ''' <param name="site">Site</param>
        ''' <param name="stateDate">Year, month and day of last re-survey</param>
        ''' <param name="projectionCode">EPSG code of projection of spatial files</param>
        ''' <param name="unit">Unit of the data in file</param>
        Public Async Function UpdateFile(ByVal id As String, ByVal name As String, ByVal fileType As String, ByVal site As String, ByVal stateDate As Date?, ByVal projectionCode As Integer?, ByVal unit As String) As Task
            ' The site argument is stored as DESCRIPTION, and stateDate as ZERO_DATE.
            Dim props As New UpdateFileRequest.UpdateFileProps With {.NAME = name, .[TYPE] = fileType, .DESCRIPTION = site, .ZERO_DATE = stateDate, .PROJECTION_EPSG = projectionCode, .UNIT = unit}
            Await SendRequest(New UpdateFileRequest(id, props))
            Dim response = Await GetOneResponse(Of SaveFileResponse)()
        End Function

        ''' <summary>
        ''' Retrieve file with given fileId
        ''' </summary>
        ''' <param name="fileId">File id of existing file</param>
        ''' <returns>File as byte array</returns>
        Public Async Function GetFile(ByVal fileId As String) As Task(Of Byte())
            ' getFile replies with a status, then a run of data pieces, then one more status. All
            ' three parts must be read so that the next call starts on a fresh message.
            Await SendRequest(New GetFileRequest(fileId))
            Dim status = Await GetOneResponse(Of RequestStatusResult)()
            Dim resp As New GetFileResponse()
            Dim buffer As New StringWriter()
            While True
                resp = Await GetOneResponse(Of GetFileResponse)()
                buffer.Write(resp.data)
                ' Stops after the piece whose idx is size - 1. With size 3, pieces 0, 1 and 2 are
                ' read, and the loop ends on idx 2.
                If (resp.idx + 1 >= resp.size) Then
                    Exit While
                End If
            End While
            ' Reads the trailing status so that it is not taken as the reply to the next request.
            Await GetOneResponse(Of RequestStatusResult)()
            Dim bufferString As String = buffer.ToString()
            ' Drops everything up to and including the first comma, which is the data URI prefix.
            ' If there is no comma, IndexOf gives -1 and the whole string is decoded.
            Dim dataString As String = bufferString.Substring(bufferString.IndexOf(",") + 1)
            Dim data() As Byte = System.Convert.FromBase64String(dataString)
            Return data
        End Function

        Public Async Function FindFiles(ByVal fileType As String) As Task(Of FileMetaData())
            Await SendRequest(New FindFilesRequest(fileType))
            Dim response = Await GetOneResponse(Of FileMetaData())()
            Return response.ToArray()
        End Function

        ''' <summary>
        ''' Serializes the request and writes it to the socket with nothing between messages, so the
        ''' replies are also split apart by Receive's brace counting.
        ''' </summary>
        Private Async Function SendRequest(ByVal req As RpcRequest) As Task
            req.id = reqId
            ' Dates are written as ISO 8601 with milliseconds and the offset or Z taken from the
            ' value's kind.
            Dim json As String = JsonConvert.SerializeObject(req, New JsonConverter() {New IsoDateTimeConverter() With {.DateTimeFormat = "yyyy'-'MM'-'dd'T'HH':'mm':'ss.fffK"}})
            Await netWriter.WriteAsync(json)
            Await netWriter.FlushAsync()
            ' Incremented only after a successful flush, so reqId - 1 is the id of the request
            ' just sent.
            reqId += 1
        End Function

        ''' <summary>
        ''' Reads exactly one message and returns its result as T. It throws when the reply id does
        ''' not match the last request or the reply carries an error.
        ''' </summary>
        Private Async Function GetOneResponse(Of T)() As Task(Of T)
            ' A closed socket gives Nothing, the default value of T, without reading anything.
            If Not client.Connected Then
                Return Nothing
            End If

            Dim serializer As New JsonSerializer With {.StringEscapeHandling = StringEscapeHandling.EscapeHtml}

            Await Receive()
            ' Rewinds the buffer so that the reader starts at the first character that Receive
            ' wrote.
            frameBuf.Position = 0
            ' The StreamReader is told to leave frameBuf open and the JsonTextReader not to close
            ' its input, so frameBuf can be reused after this Using ends.
            Using frameReader As New StreamReader(frameBuf, Encoding.UTF8, False, recvPacket.Length, True),
                jsonReader As New JsonTextReader(frameReader) With {.CloseInput = False}
                Dim response = serializer.Deserialize(Of RpcResponse(Of T))(jsonReader)
                ' Empties frameBuf before any check, so a thrown error still leaves it clean for
                ' the next message.
                frameBuf.Position = 0
                frameBuf.SetLength(0)
                ' Only one request is ever in flight, so the reply must answer the most recent id.
                If response.id <> reqId - 1 Then
                    Throw New ResponseErrorException(1, "Received response id=" & response.id & ", expected " & (reqId - 1))
                ElseIf response.error IsNot Nothing Then
                    Throw New ResponseErrorException(response.error.code, response.error.message)
                Else
                    Return response.result
                End If
            End Using
        End Function

        ' Receive data from the network stream and append
        '   one complete JSON-RPC message to frameBuf.
        ' Returns True if a complete message was received.
        Private Async Function Receive() As Task(Of Boolean)
            ' Counts passes through the read loop. After 101 passes without a complete message,
            ' the function gives up and returns False.
            Dim spin As Integer = 0
            While True
                ' Populate recvBuf with incoming data
                If recvBufReader.EndOfStream Then
                    recvBuf.Position = 0
                    recvBuf.SetLength(0)
                    Dim bytesRead As Integer = Await netStream.ReadAsync(recvPacket, 0, recvPacket.Length)
                    If bytesRead = 0 Then
                        ' Zero bytes means the peer closed the connection. This is reported as
                        ' SocketException 10054, the Winsock code for a connection reset.
                        Throw New SocketException(10054)
                    End If
                    recvBuf.Write(recvPacket, 0, bytesRead)
                    ' Moves back to the start of the bytes just written, which is position 0 after
                    ' the reset above, so that the reader sees them.
                    recvBuf.Position -= bytesRead
                    ' The reader caches decoded text from the old contents of recvBuf. Without
                    ' this call it would return stale characters instead of the new bytes.
                    recvBufReader.DiscardBufferedData()
                End If

                ' The writer is left open on frameBuf. Disposing it at the end of the Using,
                ' including on the early Return, flushes the written characters into frameBuf.
                Using writer As New StreamWriter(frameBuf, Encoding.UTF8, 128, True)
                    While Not recvBufReader.EndOfStream
                        Dim ch As Char = Convert.ToChar(recvBufReader.Read())
                        writer.Write(ch)
                        ' The character after a backslash in a string is escaped text, such as \", and neither
                        ' ends the string nor counts as a bracket, even when it arrives in the next read.
                        If escaped Then
                            escaped = False
                            Continue While
                        End If
                        ' A backslash directly followed by a brace consumes that brace without
                        ' writing it to frameBuf or counting it.
                        If ch = "\"c Then
                            Dim nextCh = recvBufReader.Peek()
                            If nextCh = AscW("{"c) OrElse nextCh = AscW("}"c) Then
                                recvBufReader.Read()
                                Continue While
                            End If
                            ' A backslash marks the next character as escaped only inside a
                            ' string. Outside a string it changes nothing.
                            escaped = inString
                        End If
                        ' An unescaped double quote enters or leaves a string, and braces inside
                        ' strings are not counted.
                        If ch = """"c Then
                            inString = Not inString
                        End If
                        If Not inString Then
                            If ch = "{"c Then
                                bracketCount += 1
                            ElseIf ch = "}"c Then
                                bracketCount -= 1
                            End If
                        End If
                        ' Returns once the braces balance. For {"a":{}} the count goes 1, 2, 1, 0,
                        ' and the function returns True on the last brace, leaving any later
                        ' characters in recvBuf.
                        If bracketCount = 0 Then
                            Return True
                        End If
                    End While
                End Using

                ' Reached only after the current read is exhausted without a complete message, so
                ' another network read follows unless the limit is passed.
                spin += 1
                If spin > 100 Then
                    Return False
                End If
            End While
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean

        ''' <summary>
        ''' Closes the network stream and then the client, only on the first call with disposing
        ''' True. Later calls do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    If netStream IsNot Nothing Then
                        netStream.Close()
                    End If
                    If client IsNot Nothing Then
                        client.Close()
                    End If
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub
#End Region
    End Class

End Namespace
