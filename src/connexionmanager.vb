' Wraps native Windows CE networking calls to open, check and drop the device's data connection.
' Connect fills a ConnectionInfo asking for an internet destination and blocks up to 30 seconds in
' the connection manager. Disconnect hangs up the first active RAS connection it finds, and
' IsConnected judges connectivity from the host's own resolved address. The methods share no
' state.
Imports System
Imports System.Net
Imports System.Runtime.InteropServices


Public Class connexionmanager
  ''' <summary>
  ''' Declared as a class with sequential layout so the native call receives a pointer to it; the
  ''' field order must match the native structure.
  ''' </summary>
  <StructLayout(LayoutKind.Sequential)> _
  Private Class ConnectionInfo
    Public cbSize As Integer
    Public dwParams As Integer
    Public dwFlags As Integer
    Public dwPriority As Integer
    Public bExclusive As Integer
    Public bDisabled As Integer
    Public guidDestNet As Guid
    Public hWnd As IntPtr
    Public uMsg As Integer
    Public lParam As Integer
    Public ulMaxCost As Integer
    Public ulMinRcvBw As Integer
    Public ulMaxConnLatency As Integer
    Public Sub New()
      cbSize = 64
      dwParams = 0
      dwFlags = 0
      dwPriority = 0
      bExclusive = 0
      bDisabled = 0
      guidDestNet = Guid.Empty
      hWnd = IntPtr.Zero
      uMsg = 0
      lParam = 0
      ulMaxCost = 0
      ulMinRcvBw = 0
      ulMaxConnLatency = 0
    End Sub
  End Class

  <DllImport("cellcore.dll")> _
   Private Overloads Shared Function ConnMgrEstablishConnection(ByVal connInfo As ConnectionInfo, _
      ByRef connection As IntPtr) As Integer
  End Function

  <DllImport("cellcore.dll")> _
    Private Overloads Shared Function ConnMgrEstablishConnectionSync(ByVal connInfo As ConnectionInfo, _
            ByRef connection As IntPtr, ByVal TimeOut As Integer, ByRef Status As Integer) As Integer
  End Function

  <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Private Structure RasConn
    Public dwSize As Integer
    Public hRasconn As IntPtr
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=RAS_MaxEntryName + 1)> _
    Public szEntryName As String
  End Structure
  Const RAS_MaxEntryName As Integer = 20

  <DllImport("coredll.dll", CharSet:=CharSet.Auto)> _
    Private Shared Function RasEnumConnections( _
        <[In](), Out()> ByVal lpRasconn() As RasConn, _
        ByRef lpcb As Integer, _
        ByRef lpcConnections As Integer) As UInteger
  End Function

  <DllImport("coredll.dll")> _
    Private Shared Function RasHangUp(ByVal hRasConn As IntPtr) As UInteger
  End Function

  Public Shared Sub Disconnect()

    Dim connc As Integer
    Dim sizeConn As Integer

    debugme("try to disconnect")

    ' With a one-element buffer only the first connection can be returned. dwSize must hold the
    ' structure size, which is also passed as the buffer size, and connc goes in as 1 and comes
    ' back as the number found.
    Dim cInfo(0) As RasConn

    sizeConn = Marshal.SizeOf(GetType(RasConn))

    connc = 1
    cInfo(0).dwSize = sizeConn
    cInfo(0).szEntryName = Nothing

    RasEnumConnections(cInfo, sizeConn, connc)

    If connc > 0 Then
      debugme("disconnect")
      RasHangUp(cInfo(0).hRasconn)
      ' Waits three seconds so the hang-up can complete before the caller goes on.
      System.Threading.Thread.Sleep(3000)
    End If
    
  End Sub

  ''' <summary>
  ''' Asks the connection manager for a connection to the internet and waits for it; True once
  ''' connected.
  ''' </summary>
  Public Shared Function Connect() As Boolean
    Dim info As New ConnectionInfo
    Dim connection As IntPtr
    Dim Status As Integer
    debugme("try to connect")
    ' CONNMGR_PARAM_GUIDDESTNET: guidDestNet holds IID_DestNetInternet.
    info.dwParams = 1
    info.guidDestNet = New Guid("436EF144-B4FB-4863-A041-8F905A62C572")
    ' Any non-zero return from the call means failure, whatever Status holds.
    If ConnMgrEstablishConnectionSync(info, connection, 30000, Status) <> 0 Then Return False
    ' CONNMGR_STATUS_CONNECTED
    Return Status = &H10
  End Function

  Public Shared Function IsConnected() As Boolean
    Try
      Dim strHostName As String
      Dim iphe As IPHostEntry
      Dim ip As String
      strHostName = Dns.GetHostName()
      iphe = Dns.GetHostEntry(strHostName)
      ip = iphe.AddressList(0).ToString
      If ip = IPAddress.Parse("127.0.0.1").ToString Then
        Return False
      Else
        Return True
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function
  
End Class
