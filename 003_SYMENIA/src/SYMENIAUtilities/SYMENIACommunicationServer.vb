Imports System.Runtime.Remoting.Channels
Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels.Ipc


Namespace SYMENIAUtilities
Public Class SYMENIACommunicationServer

    Private Shared _ipcChannel As IpcChannel = Nothing

    Public Shared Sub StartListening(ByVal serviceType As Type)
        Dim chanProperties As New Hashtable
        chanProperties.Add("portName", "SVSIPCChannel")

        'allows other processes to use this port
        chanProperties.Add("exclusiveAddressUse", False)

        chanProperties.Add("clientConnectionLimit", 20)

        _ipcChannel = New IpcChannel(chanProperties, Nothing, Nothing)
        ChannelServices.RegisterChannel(_ipcChannel, False)

        ' register the service
        RemotingConfiguration.RegisterWellKnownServiceType(serviceType, SYMENIACommunicationServices.SYMENIA_REMOTE_OBJECT, WellKnownObjectMode.Singleton)


    End Sub

    Public Shared Sub StopListening()
        Try
            ChannelServices.UnregisterChannel(_ipcChannel)
            'Don't let errors in unregistering channels crash the program 
        Catch ex As System.Exception
        End Try
    End Sub

    Private Const WM_COPY_DATA As Int32 = 74

    Private Structure COPYDATASTRUCT
        Public dwData As IntPtr
        Public cbData As IntPtr
        Public lpData As IntPtr
    End Structure

    'Call in WndProc of window that wants to receive messages 
    Public Shared Function HandleDirectSendMessage(ByRef msg As System.Windows.Forms.Message, invoker As Invoker) As Boolean
        If msg.Msg = WM_COPY_DATA Then
            Dim cds As COPYDATASTRUCT = DirectCast(Marshal.PtrToStructure(msg.LParam, GetType(COPYDATASTRUCT)), COPYDATASTRUCT)

            If cds.cbData.ToInt32() > 0 Then
                Dim buffer As Byte() = New Byte(cds.cbData.ToInt32()) {}

                'Gets the byte array pointed to by cds.lpData 
                Marshal.Copy(cds.lpData, buffer, 0, cds.cbData.ToInt32())

                'From the passed in COPYDATASTRUCT instance, get container information 
                Dim chars As Char() = System.Text.Encoding.ASCII.GetChars(buffer)
                Dim stringData As New String(chars)

                'In the text string, remove the null byte that C programs add 
                'to the end of strings, or else this message string will cause problems 
                If stringData.EndsWith(vbNullChar) Then
                    stringData = stringData.Substring(0, stringData.Length - vbNullChar.Length)
                End If

                If invoker IsNot Nothing Then
                    invoker(stringData)
                End If
            End If

            msg.Result = CType(1, IntPtr)
            Return True
        End If

        Return False
    End Function

    Public Delegate Sub Invoker(text As String)

End Class
End Namespace
