' Wraps a CoreScanner COM client so callers can open a session, find attached scanners, send
' scanner commands, and receive barcode, plug-and-play and image notifications as .NET events.
' Open must be called first: it opens the connection, registers for events, and then reads the
' device topology into a map keyed by scanner ID. Plug-and-play events keep that map current, and
' Close clears it. Each command builds an XML request and passes it to ExecCommand. The result is
' judged by comparing the shared status field with Success right after the call, so every command
' overwrites the previous response.
Imports System
Imports System.Drawing

Imports RenleTro
Imports RenleTro.Utility

Imports RenleTro.Zebra.BarcodeEngine.Commands

Public Class BarcodeEngine

#Region "Public Delegates"

    Public Delegate Sub BarcodeReadDelegate(ByVal Scanner As scanner, ByVal Barcode As BarcodeScanData)
    Public Delegate Sub ScannerConnectionChangeDelegate(ByVal Scanner As scanner, ByVal IsConnected As Boolean)

    Public Delegate Sub ScanToConnectImageRefreshDelegate(ByVal sender As Object, ByVal img As Image)
#End Region

#Region "Private Members"

    ''' <summary>
    ''' Created once in the constructor and never replaced; every command and every incoming event
    ''' passes through this client.
    ''' </summary>
    Private cs As CoreScanner.CCoreScannerClass

    ''' <summary>
    ''' Set only by OpenConnection and CloseConnection. GeneralCommand, GetDeviceTopology and
    ''' AvailableScanners send nothing while it is False.
    ''' </summary>
    Private connected As Boolean

    ''' <summary>
    ''' Maps scanner ID to scanner. It is rebuilt by GetDeviceTopology or AvailableScanners, patched
    ''' by cs_PNPEvent, and emptied once a close succeeds.
    ''' </summary>
    Private scanners As SortedList(Of Integer, scanner)

    ''' <summary>
    ''' Response XML and status code from the most recent COM call, shared by all commands; each
    ''' method reads status immediately after its own call.
    ''' </summary>
    Private outXML As String
    Private status As Integer
    ''' <summary>
    ''' Assigned only in cs_ImageEvent, when a scan-to-connect image arrives.
    ''' </summary>
    Private _ScanToConnectImage As Image

#End Region

#Region "Public Events"
    Public Event ScannerConnectionChange As ScannerConnectionChangeDelegate
    Public Event BarcodeRead As BarcodeReadDelegate

    Public Event ScanToConnectImageRefresh As ScanToConnectImageRefreshDelegate
#End Region

#Region "Public Properties"

    Public ReadOnly Property NumberOfConnectedScanners() As Integer
        Get
            Return scanners.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns a fresh list on every call, ordered by scanner ID because SortedList keeps its
    ''' values in key order; changing the returned list does not alter the internal map.
    ''' </summary>
    Public ReadOnly Property ConnectedScanners() As List(Of scanner)
        Get
            If scanners.Count = 0 Then
                Return New List(Of scanner)
            Else
                Return scanners.Values.ToList
            End If
        End Get
    End Property
    Public ReadOnly Property ScanToConnectImage As Image
        Get
            If _ScanToConnectImage Is Nothing Then
                Return Nothing
            Else
                Return _ScanToConnectImage
            End If
        End Get
    End Property

#End Region

#Region "Construction / Destruction"

#Region "New / Open / Close"

    ''' <summary>
    ''' Handlers are attached before Open, so events that arrive as soon as registration completes
    ''' already have a listener.
    ''' </summary>
    Public Sub New()
        cs = New CoreScanner.CCoreScannerClass()
        scanners = New SortedList(Of Integer, scanner)

        AddHandler cs.BarcodeEvent, AddressOf cs_BarcodeEvent
        AddHandler cs.PNPEvent, AddressOf cs_PNPEvent
        AddHandler cs.ImageEvent, AddressOf cs_ImageEvent
    End Sub

    ''' <summary>
    ''' Runs the three steps in order, each only if the previous one succeeded. The result is a
    ''' scanner count, not a success flag, so 0 can mean either a failure or no attached scanners. A
    ''' second call skips reopening but registers again and rereads the topology.
    ''' </summary>
    Public Function Open() As Integer

        If cs Is Nothing Then
            Throw New InvalidOperationException("CoreScanner failed to initialize.  Reason unknown.")
        End If

        Dim opened As Boolean = False

        opened = OpenConnection()

        If opened Then opened = RegisterForAllEvents()

        If opened Then opened = GetDeviceTopology()


        ' If any step failed, this may still be the count left over from an earlier session,
        ' because only a successful close clears the map.
        Return scanners.Count

    End Function


    Public Sub Close()

        CloseConnection()

    End Sub
#End Region

#End Region


#Region "Public Methods"

    ''' <summary>
    ''' Unlike GeneralCommand, this does not check connected first; if building the request or the
    ''' COM call throws, status is forced to -1 so the method returns False.
    ''' </summary>
    Public Function ChangeScannerHostMode(ByVal ScannerID As Integer, ByVal ScannerMode As USBHostMode, ByVal Silent As Boolean, ByVal Permanent As Boolean) As Boolean
        Try
            Call cs.ExecCommand(CMDDeviceSwitchHostMode.OpCode, CMDDeviceSwitchHostMode.Execute(ScannerID, ScannerMode, Silent, Permanent).GetXml(), outXML, status)
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Error, "XML Serialization Error: {0}", ex)
            status = -1
        End Try
        Return (status = Commands.Enumerations.Response.Success)
    End Function

    ''' <summary>
    ''' The result only reports whether the request succeeded; outXML is not read here, and
    ''' ScanToConnectImage changes only when cs_ImageEvent receives the image.
    ''' </summary>
    Public Function UpdateScanToConnectImage(ByVal Prot As CMDGetPairingBarcode.Protocol, ByVal dOption As CMDGetPairingBarcode.DefaultOption, ByVal Size As CMDGetPairingBarcode.ImageSize) As Boolean
        Try
            Call cs.ExecCommand(CMDGetPairingBarcode.OpCode, CMDGetPairingBarcode.Execute(Prot, dOption, Size).GetXml(), outXML, status)
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Error, "XML Serialization Error: {0}", ex)
            status = -1
        End Try
        Return (status = Commands.Enumerations.Response.Success)
    End Function

#Region "General Commands"
    ''' <summary>
    ''' This and the other general commands below differ only in opcode; each sends a request
    ''' carrying just the scanner ID through GeneralCommand.
    ''' </summary>
    Public Function DeviceClaim(ByVal ScannerId As Integer) As Boolean
        Return GeneralCommand(CMDDeviceClaim.OpCode, ScannerId)
    End Function

    Public Function DeviceRelease(ByVal ScannerId As Integer) As Boolean
        Return GeneralCommand(CMDDeviceRelease.OpCode, ScannerId)
    End Function

    Public Function AIMOff(ByVal ScannerId As Integer) As Boolean
        Return GeneralCommand(CMDAIMOff.OpCode, ScannerId)
    End Function

    Public Function AIMOn(ByVal ScannerId As Integer) As Boolean
        Return GeneralCommand(CMDAIMOn.OpCode, ScannerId)
    End Function

    Public Function TriggerRelease(ByVal ScannerId As Integer) As Boolean
        Return GeneralCommand(CMDTriggerRelease.OpCode, ScannerId)
    End Function

    Public Function TriggerPull(ByVal ScannerId As Integer) As Boolean
        Return GeneralCommand(CMDTriggerPull.OpCode, ScannerId)
    End Function

    Public Function ScanDisable(ByVal ScannerID As Integer) As Boolean
        Return GeneralCommand(CMDScanDisable.OpCode, ScannerID)
    End Function

    Public Function ScanEnable(ByVal ScannerID As Integer) As Boolean
        Return GeneralCommand(CMDScanEnable.OpCode, ScannerID)
    End Function

    Public Function SetParameterDefaults(ByVal ScannerId As Integer) As Boolean
        Return GeneralCommand(CMDSetParameterDefaults.OpCode, ScannerId)
    End Function

    Public Function RebootScanner(ByVal ScannerId As Integer) As Boolean
        Return GeneralCommand(CMDRebootScanner.OpCode, ScannerId)
    End Function

    Public Function SetAction(ByVal ScannerId As Integer, ByVal Action As ActionCommand) As Boolean
        Try
            Call cs.ExecCommand(CMDSetAction.OpCode, CMDSetAction.Execute(ScannerId, Action).GetXml(), outXML, status)
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Error, "XML Serialization Error: {0}", ex)
            status = -1
        End Try
        Return (status = Commands.Enumerations.Response.Success)
    End Function


#End Region

    ''' <summary>
    ''' Raises ScannerConnectionChange(True) for every scanner in the first tier, including scanners
    ''' already known, because the map is rebuilt from scratch.
    ''' </summary>
    Public Function GetDeviceTopology() As Boolean

        Dim cmd As CMDGetDeviceTopology = CMDGetDeviceTopology.Execute()
        Dim topology As ScannerTopology

        If connected Then

            Try
                Call cs.ExecCommand(CMDGetDeviceTopology.OpCode, cmd.GetXml(), outXML, status)
                topology = XmlDeserialize(Of ScannerTopology)(outXML)
                ' The map is cleared only after the response parses, so a bad response leaves the
                ' previous map intact. A duplicate ID in the response makes Add throw, which
                ' leaves the map partly filled and status at -1.
                scanners.Clear()
                For Each scnr As scanner In topology.FirstTier.scanners
                    scanners.Add(scnr.ScannerID, scnr)
                    RaiseEvent ScannerConnectionChange(scnr, True)
                Next
            Catch ex As Exception
                Logger.Log(Logger.LogLevel.Error, "XML Serialization Error: {0}", ex)
                status = -1
            End Try

        End If

        ' Nothing is sent while disconnected, so the status of an earlier call must not count.
        Return connected AndAlso (status = Commands.Enumerations.Response.Success)


    End Function

    ''' <summary>
    ''' Shared by the single-ID commands: it serializes the scanner ID, sends it with the given
    ''' opcode, and reports success from status.
    ''' </summary>
    Private Function GeneralCommand(ByVal OpCode As Integer, ByVal ScannerID As Integer) As Boolean

        If connected Then
            Try
                Dim inXML As String = XmlSerialize(Of CMDScannerID)(CMDScannerID.Execute(ScannerID))
                Call cs.ExecCommand(OpCode, inXML, outXML, status)
            Catch ex As Exception
                Logger.Log(Logger.LogLevel.Error, "XML Serialization Error: {0}", ex)
                status = -1
            End Try
        End If

        ' Nothing is sent while disconnected, so the status of an earlier call must not count.
        Return connected AndAlso (status = Commands.Enumerations.Response.Success)

    End Function

#Region "Connecting / Disconnecting"

    Private Function OpenConnection() As Boolean
        ' One API type is requested, and the count of 1 passed to cs.Open matches this array's
        ' length.
        Dim typeList As Short() = New Short(0) {}
        typeList(0) = CoreScanner.API_TYPE.SSI_SNAPI

        If Not connected Then

            Try
                Call cs.Open(0, typeList, 1, status)
                connected = (status = Commands.Enumerations.Response.Success)
            Catch ex As Exception
                Logger.Log(Logger.LogLevel.Error, "Open Error: {0}", ex)

                status = -1
                connected = False
            End Try

        End If

        Return connected

    End Function
    Private Sub CloseConnection()

        If connected Then
            Try

                Call cs.Close(0, status)

                ' If the close fails, connected stays True and the map is kept, so Close can be
                ' called again.
                connected = (status <> Commands.Enumerations.Response.Success)

                If Not connected Then
                    scanners.Clear()
                End If

            Catch ex As Exception
                Logger.Log(Logger.LogLevel.Error, "Close Error: {0}", ex)
                status = -1
            End Try
        End If
    End Sub

#End Region

#Region "Event Registration"

    Private Function RegisterForAllEvents() As Boolean
        Dim cmd As CMDRegisterForEvents = CMDRegisterForEvents.Execute()
        ' The event list from AllEvents is extended with two additional event codes, passed as
        ' strings.
        cmd.cmdArgs = AllEvents.Execute
        cmd.cmdArgs.Add("1007")
        cmd.cmdArgs.Add("1008")
        Try
            Dim inXML As String = XmlSerialize(Of CMDRegisterForEvents)(cmd)
            Call cs.ExecCommand(CMDRegisterForEvents.OpCode, inXML, outXML, status)
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Error, "XML Serialization Error: {0}", ex)
            ' On failure this path uses Failure_Invalid_XML rather than the -1 used elsewhere;
            ' either way the comparison below returns False.
            status = Commands.Enumerations.Response.Failure_Invalid_XML
        End Try
        Return (status = Commands.Enumerations.Response.Success)
    End Function

#End Region


    ''' <summary>
    ''' Rebuilds the map in the same way as GetDeviceTopology, but from the flat list that
    ''' GetScanners returns instead of the topology's first tier.
    ''' </summary>
    Private Function AvailableScanners() As Boolean
        Dim scCount As Short = Commands.Enumerations.Constants.Zero
        Dim scList As Integer() = New Integer(0) {}

        If connected Then
            Dim slist As ScannersList
            Try
                Call cs.GetScanners(scCount, scList, outXML, status)
                slist = XmlDeserialize(Of ScannersList)(outXML)
                scanners.Clear()
                For Each scnr As scanner In slist
                    scanners.Add(scnr.ScannerID, scnr)
                    RaiseEvent ScannerConnectionChange(scnr, True)

                Next
            Catch ex As Exception
                Logger.Log(Logger.LogLevel.Error, "XML Serialization Error: {0}", ex)
                status = -1
            End Try
        End If

        ' Nothing is sent while disconnected, so the status of an earlier call must not count.
        Return connected AndAlso (status = Commands.Enumerations.Response.Success)
    End Function


#End Region

#Region "CoreScanner Events"


    ''' <summary>
    ''' The scanner is looked up by the ID in the event; an ID missing from the map throws
    ''' KeyNotFoundException, which is logged, and BarcodeRead is not raised.
    ''' </summary>
    Private Sub cs_BarcodeEvent(ByVal eventType As Short, ByRef pscanData As String)
        Try
            Dim ev As BarCodeDataEvent = XmlDeserialize(Of BarCodeDataEvent)(pscanData)

            If Not ev Is Nothing Then
                RaiseEvent BarcodeRead(scanners(ev.scannerID), ev.Data.scandata)
            End If
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Error, "XML Serialization Error: {0}", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Each handler call is raised before the map is updated, so a handler that reads
    ''' ConnectedScanners still sees the state before this event.
    ''' </summary>
    Private Sub cs_PNPEvent(ByVal eventType As Short, ByRef pnpData As String)
        Dim ev As ScannerPNPEvent

        Try
            ev = XmlDeserialize(Of ScannerPNPEvent)(pnpData)
            If Not ev Is Nothing Then
                For Each scnr As scanner In ev.EventData.scanners
                    RaiseEvent ScannerConnectionChange(scnr, ev.EventData.IsConnected)

                    ' On arrival, a known ID has its entry replaced by the new object; otherwise
                    ' the scanner is added.
                    If ev.EventData.IsConnected Then
                        If scanners.ContainsKey(scnr.ScannerID) Then
                            scanners(scnr.ScannerID) = scnr
                        Else
                            scanners.Add(scnr.ScannerID, scnr)
                        End If
                    Else
                        If scanners.ContainsKey(scnr.ScannerID) Then
                            ' On departure, if the event lists as many ScannerTypes as the stored
                            ' entry, the whole entry is removed; otherwise only the listed types
                            ' are taken off it. For example, a stored entry with 2 types and an
                            ' event listing 1 stays in the map with 1 type removed.
                            If scnr.ScannerTypes.Count = scanners(scnr.ScannerID).ScannerTypes.Count Then
                                scanners.Remove(scnr.ScannerID)
                            Else
                                For Each st As scanner In scnr.ScannerTypes
                                    scanners(scnr.ScannerID).ScannerTypes.Remove(st)
                                Next
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            Logger.Log(Logger.LogLevel.Error, "XML Serialization Error: {0}", ex)
        End Try

    End Sub



    Private Sub cs_ImageEvent(ByVal eventType As Short, ByVal pimageData As Integer, ByVal fileType As Short, ByRef pimagePtr As Object, ByRef pszImageInfo As String)
        ' Only scan-to-connect images are handled; every other image type is ignored.
        If eventType = Commands.Enumerations.ImageType.Scan_To_Connect_Barcode_Image Then

            ' The COM payload is assumed to be a byte array; any other type throws an
            ' InvalidCastException here.
            Dim b() As Byte = pimagePtr

            ' The stream is left open because an image created by Image.FromStream needs its
            ' stream for as long as the image is used.
            Dim ms As New IO.MemoryStream(b, 0, b.Length)

            _ScanToConnectImage = Image.FromStream(ms)

            RaiseEvent ScanToConnectImageRefresh(Me, _ScanToConnectImage)

        End If
    End Sub


#End Region


End Class
