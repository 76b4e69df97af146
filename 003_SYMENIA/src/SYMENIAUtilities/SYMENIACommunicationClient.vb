Imports System.Runtime.InteropServices


Namespace SYMENIAUtilities
Public Class SYMENIACommunicationClient

    'http://www.experts-exchange.com/Programming/Languages/Visual_Basic/Visual_Basic_Classic/Q_23301177.html
    Private Declare Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal uMsg As Int32, ByVal wparam As IntPtr, ByVal lparam As IntPtr) As Integer

    ''' <summary>
    ''' Win32 WM_COPYDATA message number.
    ''' </summary>
    Private Const WM_COPY_DATA As Int32 = 74

    Private Structure COPYDATASTRUCT
        Public dwData As IntPtr
        Public cbData As IntPtr
        Public lpData As IntPtr
    End Structure

    Public Shared Sub SendMessage(ByVal text As String)
        Try
            Dim uri As String = String.Format("ipc://{0}/{1}", SYMENIACommunicationServices.SYMENIA_IPC_CHANNEL, SYMENIACommunicationServices.SYMENIA_REMOTE_OBJECT)
            Dim myRemoteClassInstance As ICommunicationService = DirectCast(Activator.GetObject(GetType(ICommunicationService), uri), ICommunicationService)

            myRemoteClassInstance.Message(text)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Sends an ANSI copy of the text to a window in a WM_COPYDATA message. Both unmanaged buffers
    ''' are allocated and freed inside this method.
    ''' </summary>
    Public Shared Sub DirectSendToWindow(target As IntPtr, text As String)
        Dim cds As New COPYDATASTRUCT

        'Id of listening window 
        cds.dwData = CType(Marshal.SizeOf(cds), IntPtr)

        'SYMENIACommunciationServer uses ASCII strings
        cds.cbData = CType(text.Length, IntPtr)

        'Marshal the string into memory location pointed to by cds.lpData 
        cds.lpData = Marshal.StringToHGlobalAnsi(text)

        'Allocate memory and get pointer to address 
        Dim cdsPtr As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(cds))

        'Store structure into that pointer address 
        Marshal.StructureToPtr(cds, cdsPtr, True)

        ' The four arguments make this call resolve to the user32 declaration rather than the
        ' Shared one-argument SendMessage.
        SendMessage(target, WM_COPY_DATA, IntPtr.Zero, cdsPtr)

        ' The buffers are freed only after SendMessage returns, because it blocks until the target
        ' window has handled the message. Freeing them earlier would hand the receiver released
        ' memory.
        Marshal.FreeHGlobal(cds.lpData)
        Marshal.FreeCoTaskMem(cdsPtr)
    End Sub

End Class
End Namespace
