' Takes a process snapshot through toolhelp.dll, walks it entry by entry, and wraps each entry's
' ID, executable name, thread count and memory base in a Process object. It can also end a process
' through coredll.dll. GetProcesses hands one reusable byte buffer to Process32First and
' Process32Next, and the nested ProcessEntry32 decodes each filled buffer by fixed byte offsets.
' GetProcessByName builds on GetProcesses, and Kill works from the process ID stored when the
' instance was built from a snapshot entry. Each Process holds values copied at that moment and
' set only in its constructor.
Imports System.Runtime.InteropServices
Namespace ToolHelp
''' <summary>
''' Lists device processes through a toolhelp snapshot and can end one by its process ID.
''' </summary>
Public Class Process

  Private m_processName As String
  Private m_processId As IntPtr
  Private m_threadCount As Int32
  Private m_baseAddress As Int64
  ''' <summary>
  ''' The two snapshot flags are distinct bits, so GetProcesses adds them and gets the same value a
  ''' bitwise Or would give.
  ''' </summary>
  Private Const TH32CS_SNAPPROCESS As Int32 = &H2
  Private Const TH32CS_SNAPNOHEAPS As Int32 = &H40000000
  Private Const PROCESS_TERMINATE As Int32 = 1
  Private Const INVALID_HANDLE_VALUE As Int32 = -1
  Public Declare Function CreateToolhelp32Snapshot Lib "toolhelp.dll" _
      Alias "CreateToolhelp32Snapshot" _
          (ByVal flags As Int32, _
              ByVal processid As Int32) As IntPtr

  Public Declare Function CloseToolhelp32Snapshot Lib "toolhelp.dll" _
      Alias "CloseToolhelp32Snapshot" _
          (ByVal hSnapshot As IntPtr) As Int32

  ''' <summary>
  ''' Fills the byte buffer with the first entry of the snapshot. GetProcesses treats a return of 1
  ''' as success and any other value as the end of the list.
  ''' </summary>
  Public Declare Function Process32First Lib "toolhelp.dll" _
      Alias "Process32First" (ByVal hSnapshot As IntPtr, ByVal pe As Byte()) As Int32

  Public Declare Function Process32Next Lib "toolhelp.dll" _
      Alias "Process32Next" (ByVal hSnapshot As IntPtr, ByVal pe As Byte()) As Int32

  Private Declare Function OpenProcess Lib "coredll.dll" _
      (ByVal flags As Int32, ByVal fInherit As Boolean, ByVal PID As Int32) As IntPtr

  Private Declare Function TerminateProcess Lib "coredll.dll" _
      (ByVal hProcess As IntPtr, ByVal ExitCode As UInt32) As Boolean

  Private Declare Function CloseHandle Lib "coredll.dll" _
      (ByVal hObject As IntPtr) As Boolean

  Public Sub New()

  End Sub

  ''' <summary>
  ''' Called only by GetProcesses, which passes values decoded from one snapshot entry. Nothing here
  ''' re-reads the process later.
  ''' </summary>
  Private Sub New(ByVal id As IntPtr, ByVal procname As String, ByVal threadcount As Int32, ByVal baseaddress As Int64)
    m_processId = id
    m_processName = procname
    m_threadCount = threadcount
    m_baseAddress = baseaddress
  End Sub

  ''' <summary>
  ''' Returns the executable name, so formatting a Process as text shows that name rather than the
  ''' type name.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return m_processName
  End Function

  Public ReadOnly Property BaseAddress() As Int64
    Get
      Return m_baseAddress
    End Get
  End Property

  Public ReadOnly Property ThreadCount() As Int32
    Get
      Return m_threadCount
    End Get
  End Property

  Public ReadOnly Property Handle() As Int32
    Get
      Return m_processId
    End Get
  End Property

  Public ReadOnly Property ProcessName() As String
    Get
      Return m_processName
    End Get
  End Property

  Public Sub Kill()
    ' Opens the process with terminate rights only. If the open fails, for example because the
    ' process has already exited, Kill returns without error. The result of TerminateProcess is
    ' not checked.
    Dim h As IntPtr = OpenProcess(PROCESS_TERMINATE, False, m_processId)
    If h <> IntPtr.Zero Then
      TerminateProcess(h, 0)
      CloseHandle(h)
    End If
  End Sub

  Public Shared Function GetProcessByName(ByVal sProcessName As String) As Process
    For Each ps As Process In GetProcesses()
      ' Both names are lowered before comparing, so the match is case-insensitive. A fresh
      ' snapshot is taken on every call, and the first match in snapshot order is returned.
      If ps.ProcessName.ToLower = sProcessName.ToLower Then
        Return ps
      End If
    Next
    Return Nothing
  End Function

  Public Shared Function GetProcesses() As Process()
    Dim col As New ArrayList()
    ' The snapshot handle must be released with CloseToolhelp32Snapshot.
    Dim hSnapshot As IntPtr = CreateToolhelp32Snapshot(TH32CS_SNAPPROCESS + TH32CS_SNAPNOHEAPS, 0)
    ' A failed call gives INVALID_HANDLE_VALUE (-1), which is not positive, so that case lands in
    ' the Else branch and throws.
    If hSnapshot.ToInt32() > 0 Then
      Try
        Dim pe As New ProcessEntry32
        ' The buffer carries its own size in its first four bytes, set by ToByteArray. The same
        ' buffer is passed to every Process32First and Process32Next call.
        Dim data() As Byte = pe.ToByteArray()
        Dim bret As Int32 = Process32First(hSnapshot, data)
        Dim p As Process
        Do While (bret = 1)
          ' A new ProcessEntry32 is decoded from the buffer on each pass, so each Process keeps
          ' its own values even though the next call overwrites the buffer.
          pe = New ProcessEntry32(data)
          p = New Process(New IntPtr(pe.PID), pe.Name, pe.ThreadCount, pe.BaseAddress)
          col.Add(p)
          bret = Process32Next(hSnapshot, data)
        Loop
      Catch ex As Exception
        Throw New Exception("Exception: " & ex.Message)
      End Try
      CloseToolhelp32Snapshot(hSnapshot)
      Return col.ToArray(GetType(Process))
    Else
      Throw New Exception("Unable to create snapshot")
    End If
  End Function



  'PROCESS
  Private Class ProcessEntry32

    Private Const SizeOffset As Int32 = 0
    Private Const UsageOffset As Int32 = 4
    Private Const ProcessIDOffset As Int32 = 8
    Private Const DefaultHeapIDOffset As Int32 = 12
    Private Const ModuleIDOffset As Int32 = 16
    Private Const ThreadsOffset As Int32 = 20
    Private Const ParentProcessIDOffset As Int32 = 24
    Private Const PriClassBaseOffset As Int32 = 28
    Private Const dwFlagsOffset As Int32 = 32
    Private Const ExeFileOffset As Int32 = 36
    ''' <summary>
    ''' Follows from the name field: 36 + 260 characters × 2 bytes = 556. The last field, at 560,
    ''' plus its 4 bytes gives Size = 564.
    ''' </summary>
    Private Const MemoryBaseOffset As Int32 = 556
    Private Const AccessKeyOffset As Int32 = 560
    Private Const Size As Int32 = 564
    Private Const MAX_PATH As Int32 = 260
    'Public Value
    Public dwSize As Int32
    Public cntUsage As Int32
    Public th32ProcessID As Int32
    Public th32DefaultHeapID As Int32
    Public th32ModuleID As Int32
    Public cntThreads As Int32
    Public th32ParentProcessID As Int32
    Public pcPriClassBase As Int64
    Public dwFlags As Int32
    Public szExeFile As String
    Public th32MemoryBase As Int32
    Public th32AccessKey As Int32

    Public Sub New()
    End Sub

    Public Sub New(ByVal aData() As Byte)
      dwSize = GetInt(aData, SizeOffset)
      cntUsage = GetInt(aData, UsageOffset)
      th32ProcessID = GetInt(aData, ProcessIDOffset)
      th32DefaultHeapID = GetInt(aData, DefaultHeapIDOffset)
      th32ModuleID = GetInt(aData, ModuleIDOffset)
      cntThreads = GetInt(aData, ThreadsOffset)
      th32ParentProcessID = GetInt(aData, ParentProcessIDOffset)
      pcPriClassBase = GetInt(aData, PriClassBaseOffset)
      dwFlags = GetInt(aData, dwFlagsOffset)
      szExeFile = GetString(aData, ExeFileOffset, MAX_PATH)
      th32MemoryBase = GetInt(aData, MemoryBaseOffset)
      th32AccessKey = GetInt(aData, AccessKeyOffset)
    End Sub

    Private Shared Function GetInt(ByVal aData() As Byte, ByVal Offset As Int32) As Int32
      Return BitConverter.ToInt32(aData, Offset)
    End Function
    Private Shared Sub SetUInt(ByVal aData() As Byte, ByVal Offset As Int32, ByVal Value As Int32)
      Dim aVal() As Byte = BitConverter.GetBytes(Value)
      Buffer.BlockCopy(aVal, 0, aData, Offset, aVal.Length)
    End Sub

    Private Shared Function GetUShort(ByVal aData() As Byte, ByVal Offset As Int32) As UInt16
      Return BitConverter.ToUInt16(aData, Offset)
    End Function

    Private Shared Sub SetUShort(ByVal aData() As Byte, ByVal Offset As Int32, ByVal Value As Int32)
      Dim aVal() As Byte = BitConverter.GetBytes(CType(Value, Int16))
      Buffer.BlockCopy(aVal, 0, aData, Offset, aVal.Length)
    End Sub

    Private Shared Function GetString(ByVal aData() As Byte, ByVal Offset As Int32, ByVal Length As Int32) As String
      Return System.Text.Encoding.Unicode.GetString(aData, Offset, Length)
    End Function

    Private Shared Sub SetString(ByVal aData() As Byte, ByVal Offset As Int32, ByVal Value As String)
      Dim aVal() As Byte = System.Text.Encoding.ASCII.GetBytes(Value)
      Buffer.BlockCopy(aVal, 0, aData, Offset, aVal.Length)
    End Sub

    Public Function ToByteArray() As Byte()
      Dim aData(Size) As Byte
      SetUInt(aData, SizeOffset, Size)
      Return aData
    End Function

    Public ReadOnly Property Name() As String
      Get
        ' Cuts the decoded name at its first null character. For a buffer holding "app.exe"
        ' followed by nulls, the result is "app.exe".
        Return szExeFile.Substring(0, szExeFile.IndexOf(ControlChars.NullChar))
      End Get
    End Property

    Public ReadOnly Property PID() As Int32
      Get
        Return th32ProcessID
      End Get
    End Property

    Public ReadOnly Property BaseAddress() As Int64
      Get
        ' The 32-bit memory base is widened to Int64 here.
        Return th32MemoryBase
      End Get
    End Property

    Public ReadOnly Property ThreadCount() As Int32
      Get
        Return cntThreads
      End Get
    End Property
  End Class

End Class
End Namespace
