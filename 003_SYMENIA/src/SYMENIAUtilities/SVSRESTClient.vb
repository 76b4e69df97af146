Imports System.IO
Imports System.Net
Imports System.Text

Namespace SYMENIAUtilities
''' <summary>
''' Thin HttpWebRequest wrappers. HTTP error statuses come back as the returned code, with the body
''' in result. When no response arrives at all, an exception reaches the caller.
''' </summary>
Public Class SVSRESTClient
    Public Shared Function HTTPDELETEResponse(uri As String, ByRef result As String, _
                                  Optional headers As Dictionary(Of String, String) = Nothing) As HttpStatusCode
        Dim responseStream As Stream = Nothing
        Dim responseReader As StreamReader = Nothing
        Dim statusCode As HttpStatusCode = HttpStatusCode.ServiceUnavailable
        Try
            ' Cleared first so a caller never keeps a stale body if an exception escapes.
            result = ""

            ' uri must be http or https, because other schemes create a request type that fails
            ' this cast.
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(uri), HttpWebRequest)

            'Define as a DELETE request
            request.Method = "DELETE"

            'Send as plain UTF-8 text
            request.ContentType = "text/plain;charset=utf-8"

            If headers IsNot Nothing Then
                For Each item As KeyValuePair(Of String, String) In headers
                    ' Headers.Add throws ArgumentException for restricted headers such as
                    ' Content-Type or User-Agent.
                    request.Headers.Add(item.Key, item.Value)
                Next
            End If

            Using response As HttpWebResponse = GetResponseWithoutException(request)
                responseStream = response.GetResponseStream()
                ' Closing this reader in Finally also closes the response stream.
                responseReader = New StreamReader(responseStream)
                result = responseReader.ReadToEnd()
                statusCode = response.StatusCode
            End Using
        Finally
            'Close the streams
            If responseReader IsNot Nothing Then responseReader.Close()
        End Try
        Return statusCode
    End Function

    Public Shared Function HTTPGETResponse(uri As String, ByRef result As String, _
                               Optional headers As Dictionary(Of String, String) = Nothing) As HttpStatusCode
        Dim responseStream As Stream = Nothing
        Dim responseReader As StreamReader = Nothing
        Dim statusCode As HttpStatusCode = HttpStatusCode.ServiceUnavailable
        Try
            result = ""

            ' Method stays at the HttpWebRequest default, GET, so no body is sent.
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(uri), HttpWebRequest)

            'Send as plain UTF-8 text
            request.ContentType = "text/plain;charset=utf-8"

            If headers IsNot Nothing Then
                For Each item As KeyValuePair(Of String, String) In headers
                    request.Headers.Add(item.Key, item.Value)
                Next
            End If

            Using response As HttpWebResponse = GetResponseWithoutException(request)
                responseStream = response.GetResponseStream()
                responseReader = New StreamReader(responseStream)
                result = responseReader.ReadToEnd()
                statusCode = response.StatusCode
            End Using
        Finally
            'Close the streams
            If responseReader IsNot Nothing Then responseReader.Close()
        End Try
        Return statusCode
    End Function

    Public Shared Function HTTPPOSTResponse(uri As String, data As String, ByRef result As String, _
                                            Optional headers As Dictionary(Of String, String) = Nothing, _
                                            Optional ByRef resultHeaders As Dictionary(Of String, String) = Nothing) As HttpStatusCode
        Dim responseStream As Stream = Nothing
        Dim responseReader As StreamReader = Nothing
        Dim statusCode As HttpStatusCode = HttpStatusCode.ServiceUnavailable

        Try
            result = ""

            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(uri), HttpWebRequest)

            'Define as a POST request
            request.Method = "POST"

            'Send as plain UTF-8 text
            request.ContentType = "text/plain;charset=utf-8"

            If headers IsNot Nothing Then
                For Each item As KeyValuePair(Of String, String) In headers
                    request.Headers.Add(item.Key, item.Value)
                Next
            End If

            'Only process if we have a body
            If data <> "" Then
                'Convert the submitted data into bytes
                Dim bytedata() As Byte = (New UTF8Encoding).GetBytes(data)
                ' ContentLength counts bytes, not characters, and must be set before the request
                ' stream is opened; "é" is one character but 2 bytes. A data of Nothing also sends
                ' no body, since VB treats Nothing as equal to "".
                request.ContentLength = bytedata.Length
                ' Write the data bytes to the request stream.

                Using requestStream As Stream = request.GetRequestStream()
                    requestStream.Write(bytedata, 0, bytedata.Length)
                End Using
            End If

            Using response As HttpWebResponse = GetResponseWithoutException(request)
                responseStream = response.GetResponseStream()
                responseReader = New StreamReader(responseStream)
                result = responseReader.ReadToEnd()

                ' resultHeaders must be an existing dictionary to be filled. Add throws on a key
                ' it already holds, so pass an empty one.
                If resultHeaders IsNot Nothing AndAlso response.Headers IsNot Nothing Then
                    For Each key As String In response.Headers.AllKeys
                        'Add the new entry
                        resultHeaders.Add(key, response.Headers.Get(key))
                    Next
                End If
                statusCode = response.StatusCode

            End Using
        Finally
            'Close the streams
            If responseReader IsNot Nothing Then responseReader.Close()
        End Try
        Return statusCode
    End Function

    ''' <summary>
    ''' Same steps as the POST wrapper, using the PUT method.
    ''' </summary>
    Public Shared Function HTTPPUTResponse(uri As String, data As String, ByRef result As String, _
                                           Optional headers As Dictionary(Of String, String) = Nothing, _
                                           Optional ByRef resultHeaders As Dictionary(Of String, String) = Nothing) As HttpStatusCode
        Dim responseStream As Stream = Nothing
        Dim responseReader As StreamReader = Nothing
        Dim statusCode As HttpStatusCode = HttpStatusCode.ServiceUnavailable

        Try
            result = ""
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(uri), HttpWebRequest)

            'Define as a PUT request
            request.Method = "PUT"

            'Send as plain UTF-8 text
            request.ContentType = "text/plain;charset=utf-8"

            If headers IsNot Nothing Then
                For Each item As KeyValuePair(Of String, String) In headers
                    request.Headers.Add(item.Key, item.Value)
                Next
            End If

            'Only process if we have a body
            If data <> "" Then
                'Convert the submitted data into bytes
                Dim bytedata() As Byte = (New UTF8Encoding).GetBytes(data)
                request.ContentLength = bytedata.Length
                ' Write the data bytes to the request stream.

                Using requestStream As Stream = request.GetRequestStream()
                    requestStream.Write(bytedata, 0, bytedata.Length)
                End Using
            End If

            Using response As HttpWebResponse = GetResponseWithoutException(request)
                responseStream = response.GetResponseStream()
                responseReader = New StreamReader(responseStream)
                result = responseReader.ReadToEnd()

                If resultHeaders IsNot Nothing AndAlso response.Headers IsNot Nothing Then
                    For Each key As String In response.Headers.AllKeys
                        'Add the new entry
                        resultHeaders.Add(key, response.Headers.Get(key))
                    Next
                End If
                statusCode = response.StatusCode
            End Using
        Finally
            'Close the streams
            If responseReader IsNot Nothing Then responseReader.Close()
        End Try
        Return statusCode
    End Function


    ''' <summary>
    ''' Function that will extract a certain element from a header sub-headers.
    ''' Header elements typically look like this one: id="144ac05648215f0b84119f4c6a3d772f";path="xml/utility/test2.xml";type="text/xml"
    ''' </summary>
    ''' <param name="header">The string representation of the header</param>
    ''' <param name="name">The name of file to search for</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetElementFromHeader(header As String, name As String) As String
        ' Matches the first occurrence of name anywhere, even inside another value. It returns the
        ' text from one character past the name up to the next ";". The value keeps its quotes,
        ' and the last element, which no ";" follows, runs to the end of the header.
        header = Trim(header)
        Dim start As Integer = header.IndexOf(name)
        If start >= 0 Then
            'There is a match
            Dim endIndex As Integer = header.IndexOf(";",
                                                         start + name.Length + 1)
            'The last element have no terminating semicolumn
            If endIndex < 0 Then endIndex = header.Length
            ' For a="x";b="y" and name "a": start is 0, the value begins at 2 and ";" is at 5,
            ' so the length is 3 and the result is "x" with its quotes.
            Return header.Substring(start + name.Length + 1, endIndex - start - name.Length - 1)
        End If
        Return ""
    End Function


    'Function to handle exception
    Private Shared Function GetResponseWithoutException(request As HttpWebRequest) As HttpWebResponse
        ' For 4xx and 5xx statuses the WebException carries the response, which is returned so
        ' callers see the status and body. When no response was received, such as on a DNS failure
        ' or timeout, e.Response is Nothing.
        Try
            Return DirectCast(request.GetResponse(), HttpWebResponse)
        Catch e As WebException
            Return DirectCast(e.Response, HttpWebResponse)
        End Try
    End Function
End Class
End Namespace
