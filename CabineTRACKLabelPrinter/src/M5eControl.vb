Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.CabineTRACK.CALVENEX.MelleLio
Imports RenleTro.Threading
Imports ThingMagic

Namespace Global.RenleTro.RFID.ThingMagic

    ''' <summary>
    ''' One tag in the reader's field: its EPC (hex), the tag it decodes to (Nothing when no known
    ''' tag) and the antenna that saw it.
    ''' </summary>
    Public Class RFIDTag
        Public ReadOnly EPC As String
        Public ReadOnly EPCData As EPCEncoding
        Public ReadOnly Antenna As Integer

        Public Sub New(ByVal EPC As String, ByVal EPCData As EPCEncoding, ByVal Antenna As Integer)
            Me.EPC = EPC
            Me.EPCData = EPCData
            Me.Antenna = Antenna
        End Sub
    End Class

    Public Class ReaderInformation
        Public ReadOnly Uri As String

        Public Sub New(ByVal Uri As String)
            Me.Uri = Uri
        End Sub
    End Class

    ''' <summary>
    ''' Keeps the ThingMagic M5e reader connected on its own thread and reports the tags in its
    ''' field after every read.
    ''' </summary>
    Public Class M5eControl
        Inherits ThreadedControl

        Public Enum CtrlState
            Disconnected
            Reading
        End Enum

        Public Delegate Sub ConnectionStatusChangedDelegate(ByVal IsConnected As Boolean)
        Public Delegate Sub ReaderInformationChangeDelegate(ByVal Device As M5eControl, ByVal Info As ReaderInformation)
        Public Delegate Sub StatusChangeDelegate(ByVal Sender As M5eControl, ByVal State As CtrlState)
        Public Delegate Sub RFIDTagsReadDelegate(ByVal Sender As M5eControl, ByVal Tags As List(Of RFIDTag))

        Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
        Public Event ReaderInformationChange As ReaderInformationChangeDelegate
        Public Event StatusChange As StatusChangeDelegate
        Public Event RFIDTagsRead As RFIDTagsReadDelegate

        ''' <summary>
        ''' Milliseconds that each pass of Run hands to reader.Read; this bounds how long a pass can
        ''' block before the stop flag is checked again.
        ''' </summary>
        Private Const ReadTimeout As Integer = 250

        ''' <summary>
        ''' Guards only _reader. Run and Release copy or swap the field under it, so Disconnect on
        ''' another thread can clear the field while Run works with its own copy.
        ''' </summary>
        Private ReadOnly _lock As New Object
        Private _reader As Reader
        ''' <summary>
        ''' Set by Connect and Disconnect, read by Run. Run checks it only while no reader is held.
        ''' </summary>
        Private _connectWanted As Boolean

        ''' <summary>
        ''' Connect without waiting for a Connect call when the thread starts.
        ''' </summary>
        Public Property AllowAutoConnect As Boolean
        ''' <summary>
        ''' Antenna numbers separated by commas.
        ''' </summary>
        Public Property AllowedRFIDAntennas As String
        Public Property LogLevel As RenleTro.Logger.LogLevel
        ''' <summary>
        ''' The Gen2 access password given to the reader when it connects.
        ''' </summary>
        Public Property Password As String
        Public Property PrinterVoltage As Double

        ''' <summary>
        ''' True from a successful TryConnect until the next Release.
        ''' </summary>
        Public ReadOnly Property IsReaderSet As Boolean
            Get
                SyncLock _lock
                    Return _reader IsNot Nothing
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Only sets the wish; Run acts on it within about a second, on its next pass without a
        ''' reader.
        ''' </summary>
        Public Sub Connect()
            _connectWanted = True
        End Sub

        ''' <summary>
        ''' Lets go of the reader and stays disconnected until Connect; True when it was connected.
        ''' </summary>
        Public Function Disconnect(ByVal Timeout As Integer) As Boolean
            ' Cleared before Release, so Run does not connect again right after the reader is let
            ' go.
            _connectWanted = False
            Return Release()
        End Function

        Public Overrides Sub Run()
            ' AllowAutoConnect is read once, at thread start. An earlier Connect call also
            ' survives, because of the OrElse.
            _connectWanted = _connectWanted OrElse AllowAutoConnect
            ' WaitOne(0) tests the stop signal without blocking.
            Do Until StopRequested.WaitOne(0)
                Dim reader As Reader
                SyncLock _lock
                    reader = _reader
                End SyncLock
                If reader Is Nothing Then
                    If _connectWanted Then TryConnect()
                    ' Waits about a second between connect attempts, but returns at once when a
                    ' stop is requested.
                    StopRequested.WaitOne(1000)
                    Continue Do
                End If
                Try
                    Dim tags As New List(Of RFIDTag)
                    For Each read As TagReadData In reader.Read(ReadTimeout)
                        tags.Add(New RFIDTag(read.EpcString, ToEncoding(read), read.Antenna))
                    Next
                    ' Raised after every read, even with an empty list, so subscribers can tell
                    ' when a tag has left the field.
                    RaiseEvent RFIDTagsRead(Me, tags)
                Catch ex As ReaderException
                    Log("Reader lost: {0}", ex.Message)
                    ' After Release, the next pass finds no reader and reconnects if a connection
                    ' is still wanted.
                    Release()
                End Try
            Loop
            ' Raises the disconnect events only if a reader was still held when the loop ended.
            Release()
        End Sub

        Private Sub TryConnect()
            ' The URI is read from the configuration on each attempt, so a changed value applies
            ' to the next connect.
            Dim uri As String = Global.CabineTRACK_Label_Printer.App.Configuration.M5eReaderUri
            Dim reader As Reader = Nothing
            Try
                reader = Reader.Create(uri)
                reader.Connect()
                ' For example, "1,2" becomes {1, 2}. An entry CInt cannot convert throws, which
                ' lands in the Catch, and the connect fails.
                reader.ParamSet("/reader/antenna/portList", AllowedRFIDAntennas.Split(","c).Select(Function(a) CInt(a)).ToArray())
                reader.ParamSet("/reader/gen2/accessPassword", Password)
            Catch ex As Exception
                Log("Reader {0} not connected: {1}", uri, ex.Message)
                ' A reader that was created but failed during setup is destroyed; _reader stays
                ' Nothing, so Run tries again later.
                If reader IsNot Nothing Then reader.Destroy()
                Return
            End Try
            ' The reader is published only after connect and both parameters succeed, so Run never
            ' reads from a half-configured reader.
            SyncLock _lock
                _reader = reader
            End SyncLock
            RaiseEvent ConnectionStatusChanged(True)
            RaiseEvent ReaderInformationChange(Me, New ReaderInformation(uri))
            RaiseEvent StatusChange(Me, CtrlState.Reading)
        End Sub

        Private Function Release() As Boolean
            Dim reader As Reader
            ' Swapping under the lock lets only one caller take a given reader, so it is destroyed
            ' once and the events fire once.
            SyncLock _lock
                reader = _reader
                _reader = Nothing
            End SyncLock
            If reader Is Nothing Then Return False
            reader.Destroy()
            RaiseEvent ConnectionStatusChanged(False)
            RaiseEvent StatusChange(Me, CtrlState.Disconnected)
            Return True
        End Function

        ''' <summary>
        ''' The tag the PC word and EPC decode to, or Nothing.
        ''' </summary>
        Private Shared Function ToEncoding(ByVal Read As TagReadData) As EPCEncoding
            Dim encoding As EPCEncoding = Nothing
            ' PC bytes 30-00 become "3000", so the converter receives "3000 " followed by the EPC
            ' hex.
            Dim hex As String = BitConverter.ToString(Read.Tag.PcBytes).Replace("-", "") & " " & Read.EpcString
            ' The Boolean result is ignored. The method returns whatever this call leaves in
            ' encoding, which starts as Nothing.
            MelleLioTag.TryConvertTagHexToEPCEncoding(hex, encoding)
            Return encoding
        End Function

        Private Sub Log(ByVal Format As String, ByVal ParamArray Args() As Object)
            ' A message is logged only when the configured LogLevel compares at or below Warn.
            If RenleTro.Logger.LogLevel.Warn >= LogLevel Then RenleTro.Logger.Log(RenleTro.Logger.LogLevel.Warn, Format, Args)
        End Sub

    End Class

End Namespace
