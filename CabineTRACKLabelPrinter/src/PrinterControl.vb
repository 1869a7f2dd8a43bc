Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net.Sockets
Imports RenleTro.Threading

''' <summary>
''' Where the Zebra RFID label printer is reached (raw ZPL over TCP) and how its labels are made.
''' </summary>
Public Class ZebraConfig

    Public Const RawPrintPort As Integer = 9100

    Public Property Address As String
    Public Property Port As Integer = RawPrintPort
    Public Property PrintTestLabel As Boolean

    Public Shared Function FromAppConfig(ByVal Config As AppConfig, ByVal PrintTestLabel As Boolean) As ZebraConfig
        Return New ZebraConfig With {.Address = Config.PrinterIPAddress, .PrintTestLabel = PrintTestLabel}
    End Function

    ''' <summary>
    ''' One label: the tag data is written to the label's RFID tag (^RFW), the run, order and panel
    ''' size are printed as text.
    ''' </summary>
    Public Shared Function BuildLabel(ByVal TagData As String, ByVal RunNumber As String, ByVal OrderNumber As String, ByVal Dimension As String) As String
        Return String.Format("^XA^RFW,H^FD{0}^FS^FO40,40^A0N,50,50^FD{1}^FS^FO40,110^A0N,40,40^FD{2}^FS^FO40,170^A0N,40,40^FD{3}^FS^XZ",
                             TagData, RunNumber, OrderNumber, Dimension)
    End Function

    Friend Const TestLabel As String = "^XA^FO40,40^A0N,50,50^FDTest Label^FS^XZ"

End Class

''' <summary>
''' Keeps a connection to the label printer on its own thread, sends the queued labels one by one
''' and reports what the printer answers about each label's RFID data.
''' </summary>
Public Class PrinterControl
    Inherits ThreadedControl

    Public Enum CtrlState
        Disconnected
        Connected
        Printing
    End Enum

    Public Delegate Sub ConnectionStatusChangedDelegate(ByVal Control As PrinterControl, ByVal IsConnected As Boolean)
    Public Delegate Sub LabelPrintedDelegate(ByVal Printer As PrinterControl, ByVal Success As Boolean, ByVal Reply As String)
    Public Delegate Sub PrintQueueEmptyDelegate(ByVal Printer As PrinterControl)
    Public Delegate Sub StatusChangedDelegate(ByVal Printer As PrinterControl, ByVal State As CtrlState)

    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    Public Event LabelPrinted As LabelPrintedDelegate
    Public Event PrintQueueEmpty As PrintQueueEmptyDelegate
    Public Event StatusChanged As StatusChangedDelegate

    ''' <summary>
    ''' How long the printer may take to answer a label that writes RFID data.
    ''' </summary>
    Private Const ReplyTimeout As Integer = 5000

    Private ReadOnly _config As ZebraConfig
    Private ReadOnly _labels As New BlockingCollection(Of String)
    Private ReadOnly _lock As New Object
    Private _client As TcpClient
    Private _connectWanted As Boolean = True

    Private Sub New(ByVal Config As ZebraConfig)
        _config = Config
    End Sub

    Public Shared Function FromZebraConfig(ByVal Config As ZebraConfig) As PrinterControl
        Return New PrinterControl(Config)
    End Function

    Public ReadOnly Property IsConnected As Boolean
        Get
            SyncLock _lock
                Return _client IsNot Nothing
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Points the control at another printer address; takes effect at the next Connect.
    ''' </summary>
    Public Sub InitializePrinter(ByVal Address As String)
        _config.Address = Address
    End Sub

    Public Sub Connect()
        _connectWanted = True
    End Sub

    ''' <summary>
    ''' Closes the connection and keeps it closed until Connect; True when it was open.
    ''' </summary>
    Public Function Disconnect(ByVal Timeout As Integer) As Boolean
        _connectWanted = False
        Return CloseConnection()
    End Function

    Public Sub Print(ByVal ZPL As String)
        _labels.Add(ZPL)
    End Sub

    Public Overrides Sub Run()
        Do Until StopRequested.WaitOne(0)
            Dim client As TcpClient
            SyncLock _lock
                client = _client
            End SyncLock
            If client Is Nothing Then
                If _connectWanted Then TryConnect()
                StopRequested.WaitOne(1000)
                Continue Do
            End If

            Dim label As String = Nothing
            Try
                If _labels.TryTake(label, 200) Then
                    RaiseEvent StatusChanged(Me, CtrlState.Printing)
                    Dim reply As String = SendLabel(client, label)
                    RaiseEvent LabelPrinted(Me, reply IsNot Nothing, reply)
                    If _labels.Count = 0 Then RaiseEvent PrintQueueEmpty(Me)
                    RaiseEvent StatusChanged(Me, CtrlState.Connected)
                ElseIf ConnectionDropped(client) Then
                    CloseConnection()
                End If
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is InvalidOperationException
                RenleTro.Logger.Log(RenleTro.Logger.LogLevel.Error, "Printer connection lost: {0}", ex.Message)
                If label IsNot Nothing Then RaiseEvent LabelPrinted(Me, False, Nothing)
                CloseConnection()
            End Try
        Loop
        CloseConnection()
    End Sub

    Private Sub TryConnect()
        Dim client As New TcpClient()
        Try
            If Not client.ConnectAsync(_config.Address, _config.Port).Wait(3000) Then Throw New SocketException(CInt(SocketError.TimedOut))
            client.GetStream().ReadTimeout = ReplyTimeout
            If _config.PrintTestLabel Then Write(client, ZebraConfig.TestLabel)
        Catch ex As Exception
            client.Close()
            Return
        End Try
        SyncLock _lock
            _client = client
        End SyncLock
        RaiseEvent ConnectionStatusChanged(Me, True)
        RaiseEvent StatusChanged(Me, CtrlState.Connected)
    End Sub

    Private Function CloseConnection() As Boolean
        Dim client As TcpClient
        SyncLock _lock
            client = _client
            _client = Nothing
        End SyncLock
        If client Is Nothing Then Return False
        client.Close()
        RaiseEvent ConnectionStatusChanged(Me, False)
        RaiseEvent StatusChanged(Me, CtrlState.Disconnected)
        Return True
    End Function

    ''' <summary>
    ''' A closed socket reads as readable with no data; one closed from another thread has none.
    ''' </summary>
    Private Shared Function ConnectionDropped(ByVal Client As TcpClient) As Boolean
        Dim socket As Socket = Client.Client
        Return socket Is Nothing OrElse (socket.Poll(0, SelectMode.SelectRead) AndAlso socket.Available = 0)
    End Function

    Private Shared Sub Write(ByVal Client As TcpClient, ByVal ZPL As String)
        Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes(ZPL)
        Client.GetStream().Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>
    ''' Sends one label. A label that writes RFID data is answered by the printer with one line
    ''' about the data written; Nothing when no answer comes in time.
    ''' </summary>
    Private Shared Function SendLabel(ByVal Client As TcpClient, ByVal ZPL As String) As String
        Write(Client, ZPL)
        If Not ZPL.Contains("^RFW") Then Return ""
        Try
            Return New StreamReader(Client.GetStream(), Text.Encoding.ASCII).ReadLine()
        Catch ex As IOException
            Return Nothing
        End Try
    End Function

End Class

''' <summary>
''' The printer's answer about one label's RFID data: "status,data", where status is OK or VOID and
''' data is the tag data (hex) the printer wrote.
''' </summary>
Public Class RFIDPrintLogRecord

    Public ReadOnly RFIDStatus As String
    Public ReadOnly Data As String

    Private Sub New(ByVal RFIDStatus As String, ByVal Data As String)
        Me.RFIDStatus = RFIDStatus
        Me.Data = Data
    End Sub

    ''' <summary>
    ''' Nothing when the answer is not in that form.
    ''' </summary>
    Public Shared Function Parse(ByVal Reply As String) As RFIDPrintLogRecord
        Dim parts() As String = Reply.Trim().Split(","c)
        If parts.Length <> 2 Then Return Nothing
        Return New RFIDPrintLogRecord(parts(0), parts(1))
    End Function

    Public Overrides Function ToString() As String
        Return String.Concat(RFIDStatus, ",", Data)
    End Function

End Class
