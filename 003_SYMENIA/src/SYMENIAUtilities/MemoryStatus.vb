' Takes a snapshot of system memory figures through the Win32 GlobalMemoryStatus call and exposes
' them as shared read-only Integer properties. The shared constructor fills the snapshot once, and
' it changes only when Refresh is called.
Namespace SYMENIAUtilities

''' <summary>
''' Class to get memory infos
''' </summary>
Public Class MemoryStatus
  Private Declare Sub GlobalMemoryStatus Lib "kernel32.dll" (ByRef lpBuffer As MEMORY_STATUS)
  ''' <summary>
  ''' Keep the field order and widths as they are: the native call fills this structure by position,
  ''' and the UIntPtr fields follow the process's pointer size.
  ''' </summary>
  Private Structure MEMORY_STATUS
    Dim dwLength As Integer
    Dim dwMemoryLoad As Integer
    Dim dwTotalPhys As UIntPtr
    Dim dwAvailPhys As UIntPtr
    Dim dwTotalPageFile As UIntPtr
    Dim dwAvailPageFile As UIntPtr
    Dim dwTotalVirtual As UIntPtr
    Dim dwAvailVirtual As UIntPtr
  End Structure
  ''' <summary>
  ''' A shared snapshot that Refresh writes and every property reads.
  ''' </summary>
  Private Shared m_ms As MEMORY_STATUS

  Shared Sub New()
    Refresh()
  End Sub

  ''' <summary>
  ''' Refresh memory info
  ''' </summary>
  Public Shared Sub Refresh()
    GlobalMemoryStatus(m_ms)
  End Sub

  Private Shared Function ToInt(ByVal v As UIntPtr) As Integer
    ' Clamps rather than overflowing: any value above Integer.MaxValue (2147483647) reads as that
    ' value.
    Return CInt(Math.Min(v.ToUInt64(), CULng(Integer.MaxValue)))
  End Function

  Public Shared ReadOnly Property MemoryLoad() As Integer
    Get
      Return m_ms.dwMemoryLoad
    End Get
  End Property

  Public Shared ReadOnly Property TotalPhysical() As Integer
    Get
      Return ToInt(m_ms.dwTotalPhys)
    End Get
  End Property

  Public Shared ReadOnly Property AvaliablePhysical() As Integer
    Get
      Return ToInt(m_ms.dwAvailPhys)
    End Get
  End Property

  Public Shared ReadOnly Property TotalPageFile() As Integer
    Get
      Return ToInt(m_ms.dwTotalPageFile)
    End Get
  End Property

  Public Shared ReadOnly Property AvailablePageFile() As Integer
    Get
      Return ToInt(m_ms.dwAvailPageFile)
    End Get
  End Property

  Public Shared ReadOnly Property TotalVirtual() As Integer
    Get
      Return ToInt(m_ms.dwTotalVirtual)
    End Get
  End Property

  Public Shared ReadOnly Property AvailableVirtual() As Integer
    Get
      Return ToInt(m_ms.dwAvailVirtual)
    End Get
  End Property
End Class

End Namespace
