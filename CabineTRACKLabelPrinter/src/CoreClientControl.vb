Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Xml.Serialization
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.Threading

Namespace Global.RenleTro.CabineTRACK.CWS.Comm

    ''' <summary>
    ''' One production run as the core server keeps it.
    ''' </summary>
    Public Class CWSRFIDRecord
        Public RunNumber As String
        Public ItemNumber As String
        Public Quantity As Integer
        Public PanelWidthASCII As String
        Public PanelLengthASCII As String
        Public ProcessCode As Integer
        Public WareHouse As String
        Public OrderNumberHigh As Integer
    End Class

    ''' <summary>
    ''' A tag seen at this station, as it is reported to the core server.
    ''' </summary>
    Public Class TagObservation

        Public Enum ObservationType
            Printed
        End Enum

        Public Timestamp As DateTime
        Public Warehouse As String
        Public RunNumber As String
        Public StationName As String
        Public ObsType As ObservationType
        Public ReaderId As Integer
        Public Antenna As Integer
        Public TagURI As String

        Public Sub SetTag(ByVal Tag As EPCEncoding)
            TagURI = Tag.GetRawURI()
        End Sub

    End Class

    ''' <summary>
    ''' The connection to the core server, reached at the address that the program's configuration
    ''' file gives under the endpoint name (appSettings). Run numbers are looked up at once; tag
    ''' observations are queued and sent in order by the control's thread while the server answers.
    ''' </summary>
    Public Class CoreClientControl
        Inherits ThreadedControl

        Public Delegate Sub ConnectionStatusChangedDelegate(ByVal Sender As Object, ByVal Success As Boolean)
        Public Delegate Sub TagObservationSentDelegate(ByVal Sender As Object, ByVal OrderNum As Integer)
        Public Delegate Sub TagObservationStoredDelegate(ByVal Sender As Object, ByVal OrderNum As Integer)

        Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
        Public Event TagObservationSent As TagObservationSentDelegate
        Public Event TagObservationStored As TagObservationStoredDelegate

        Private Const RequestTimeout As Integer = 3000

        Private ReadOnly _address As String
        Private ReadOnly _clientName As String
        Private ReadOnly _queue As New Queue(Of TagObservation)
        Private _connected As Boolean
        Private _orderNumber As Integer

        Public Sub New(ByVal Address As String, ByVal ClientName As String)
            _address = Address
            _clientName = ClientName
        End Sub

        Public Shared Function FromAppConfig(ByVal Config As Global.CabineTRACK_Label_Printer.AppConfig, ByVal ClientName As String) As CoreClientControl
            Return New CoreClientControl(ConfigurationManager.AppSettings(Config.CoreEndpointName), ClientName)
        End Function

        ''' <summary>
        ''' True while the server answers, so observations go out as they come; False while they
        ''' wait in the queue.
        ''' </summary>
        Public ReadOnly Property ActivelyQueuing As Boolean
            Get
                Return _connected
            End Get
        End Property

        ''' <summary>
        ''' The order number the server gave the last observation sent.
        ''' </summary>
        Public ReadOnly Property CurrentOrderNumber As Integer
            Get
                Return _orderNumber
            End Get
        End Property

        Public Function TryGetRunInfo(ByVal RunNumber As String, ByRef Record As CWSRFIDRecord, ByRef NestCodeFound As Boolean, ByRef TargetLastSeen As Date) As Boolean
            Try
                Using reply As Stream = Request("runs/" & Uri.EscapeDataString(RunNumber), Nothing)
                    Record = CType(New XmlSerializer(GetType(CWSRFIDRecord)).Deserialize(reply), CWSRFIDRecord)
                End Using
                Return True
            Catch ex As WebException
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Queues the observation; the queue length is reported through TagObservationStored.
        ''' </summary>
        Public Function WriteObservation(ByVal Observation As TagObservation) As Boolean
            Dim count As Integer
            SyncLock _queue
                _queue.Enqueue(Observation)
                count = _queue.Count
            End SyncLock
            RaiseEvent TagObservationStored(Me, count)
            Return True
        End Function

        Public Overrides Sub Run()
            Do
                Dim reachable As Boolean = SendQueued()
                If reachable <> _connected Then
                    _connected = reachable
                    RaiseEvent ConnectionStatusChanged(Me, reachable)
                End If
            Loop Until StopRequested.WaitOne(1000)
        End Sub

        ''' <summary>
        ''' Sends the queued observations in order; False when the server does not answer.
        ''' </summary>
        Private Function SendQueued() As Boolean
            Try
                Request("", Nothing).Close()
                Do
                    Dim observation As TagObservation
                    SyncLock _queue
                        If _queue.Count = 0 Then Return True
                        observation = _queue.Peek()
                    End SyncLock
                    Using body As New MemoryStream()
                        Call New XmlSerializer(GetType(TagObservation)).Serialize(body, observation)
                        Using reply As New StreamReader(Request("observations", body.ToArray()))
                            _orderNumber = Integer.Parse(reply.ReadToEnd().Trim())
                        End Using
                    End Using
                    SyncLock _queue
                        _queue.Dequeue()
                    End SyncLock
                    RaiseEvent TagObservationSent(Me, _orderNumber)
                Loop
            Catch ex As WebException
                Return False
            End Try
        End Function

        ''' <summary>
        ''' GET when Body is Nothing, else POST of the XML body; the reply's body.
        ''' </summary>
        Private Function Request(ByVal Path As String, ByVal Body() As Byte) As Stream
            Dim web As HttpWebRequest = CType(WebRequest.Create(_address & Path), HttpWebRequest)
            web.Timeout = RequestTimeout
            web.Headers.Add("X-Client-Name", _clientName)
            If Body IsNot Nothing Then
                web.Method = "POST"
                web.ContentType = "text/xml"
                Using stream As Stream = web.GetRequestStream()
                    stream.Write(Body, 0, Body.Length)
                End Using
            End If
            Return web.GetResponse().GetResponseStream()
        End Function

    End Class

End Namespace
