Imports System.Drawing
Imports CoreScanner
Imports RenleTro.Zebra.BarcodeEngine
Imports Xunit

''' <summary>
''' BarcodeEngine joined to the CoreScanner stand-in, whose driver is shared by the process: each
''' test attaches its own scanners, and Dispose closes the engine and detaches them again.
''' IsConnected compares a plug-and-play status with a hidden value, which reads as 0; the stand-in
''' writes the change's event type as that status (attached 0, detached 1).
''' </summary>
Public Class BarcodeEngineTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so every test gets its own engine,
    ''' and Dispose closes it when the test ends.
    ''' </summary>
    Private ReadOnly engine As New BarcodeEngine()
    ''' <summary>
    ''' Keeps only the scanner ID of each attach, without its sub-types, because Dispose detaches by
    ''' ID alone.
    ''' </summary>
    Private ReadOnly attached As New List(Of String)
    ''' <summary>
    ''' Records each connection event as the scanner ID plus "+" for connected or "-" for
    ''' disconnected. For example, attaching scanner 2 adds "2+", and tests compare the whole list
    ''' to check the order.
    ''' </summary>
    Private ReadOnly changes As New List(Of String)

    Public Sub New()
        ' The handler is subscribed before any test calls Open, so the events that Open raises for
        ' scanners already attached are captured too.
        AddHandler engine.ScannerConnectionChange, Sub(s, connected) changes.Add(s.ScannerID & If(connected, "+", "-"))
    End Sub

    ''' <summary>
    ''' The text goes to the driver as "attach &lt;id&gt; [sub-types…]". For example, "2 21 22"
    ''' attaches scanner 2 with sub-types 21 and 22, and only "2" is recorded for Dispose.
    ''' </summary>
    Private Sub Attach(ByVal idAndSubTypes As String)
        CCoreScannerClass.Input("attach " & idAndSubTypes)
        attached.Add(idAndSubTypes.Split(" "c)(0))
    End Sub

    ''' <summary>
    ''' Reduces scanners to their IDs so that Assert.Equal compares plain integer arrays.
    ''' </summary>
    Private Shared Function IDs(ByVal list As IEnumerable(Of scanner)) As Integer()
        Return list.Select(Function(s) s.ScannerID).ToArray()
    End Function

    ''' <summary>
    ''' xUnit calls this after every test, whether it passed or failed. The engine is closed first,
    ''' then each scanner this test attached is detached from the driver.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        engine.Close()
        For Each id As String In attached
            CCoreScannerClass.Input("detach " & id)
        Next
    End Sub

    <Fact>
    Public Sub OpenListsAttachedScanners_CloseClearsThem()
        Attach("1")
        Attach("2 21 22")
        ' Open returns the number of scanners it lists (2 here), and raises one connection change
        ' per scanner in attach order.
        Assert.Equal(2, engine.Open())
        Assert.Equal({"1+", "2+"}, changes)
        ' Index 1 is the second entry, scanner 2. Its ScannerTypes hold the sub-types given when
        ' it was attached.
        Assert.Equal({21, 22}, IDs(engine.ConnectedScanners(1).ScannerTypes))
        engine.Close()
        ' Close empties the list, so the count drops to 0.
        Assert.Equal(0, engine.NumberOfConnectedScanners)
        ' Closed, nothing is sent: no command or topology refresh reads as done.
        Assert.False(engine.DeviceClaim(1))
        Assert.False(engine.GetDeviceTopology())
    End Sub

    <Fact>
    Public Sub CommandsByID_AnsweredForAttachedScanner_FalseForUnknown()
        Attach("1")
        engine.Open()
        ' Ten commands, each taking a scanner ID and returning whether the driver answered it.
        Dim commands As Func(Of Integer, Boolean)() = {AddressOf engine.DeviceClaim, AddressOf engine.DeviceRelease,
            AddressOf engine.AIMOn, AddressOf engine.AIMOff, AddressOf engine.TriggerPull, AddressOf engine.TriggerRelease,
            AddressOf engine.ScanDisable, AddressOf engine.ScanEnable, AddressOf engine.SetParameterDefaults, AddressOf engine.RebootScanner}
        Assert.All(commands, Sub(c) Assert.True(c(1)))
        ' Scanner 9 was never attached, so every command returns False for it.
        Assert.All(commands, Sub(c) Assert.False(c(9)))
    End Sub

    <Fact>
    Public Sub SetAction_HiddenTemplateGivesNoXml_DriverRefusesIt()
        Attach("1")
        engine.Open()
        Assert.False(engine.SetAction(1, ActionCommand.ThreeShortHigh))
    End Sub

    ''' <summary>
    ''' Each row pairs a host mode with the code the driver should record. The last row shows that
    ''' 0, which is not a named member, gets the same code as USB_SNAPINoImaging.
    ''' </summary>
    <Theory>
    <InlineData(USBHostMode.USB_IBMHID, "XUA-45001-1")>
    <InlineData(USBHostMode.USB_IBMTT, "XUA-45001-2")>
    <InlineData(USBHostMode.USB_HIDKB, "XUA-45001-3")>
    <InlineData(USBHostMode.USB_OPOS, "XUA-45001-8")>
    <InlineData(USBHostMode.USB_SNAPIwImaging, "XUA-45001-9")>
    <InlineData(USBHostMode.USB_SNAPINoImaging, "XUA-45001-10")>
    <InlineData(USBHostMode.USB_CDCSerialEmulation, "XUA-45001-11")>
    <InlineData(CType(0, USBHostMode), "XUA-45001-10")>
    Public Sub ChangeScannerHostMode_SendsTheModesCode(ByVal mode As USBHostMode, ByVal code As String)
        Attach("1")
        engine.Open()
        Assert.True(engine.ChangeScannerHostMode(1, mode, False, True))
        ' "devices" returns the driver's device text, which includes the last host mode command.
        ' The silent and permanent flags shown there must match the False and True passed above.
        Assert.Contains("host mode " & code & " (silent False, permanent True)", CCoreScannerClass.Input("devices"))
    End Sub

    <Fact>
    Public Sub HostModeCommand_SerializesWithBothFlagsInTurn()
        ' Serializing and reading back with opposite flag values (True then False) shows the two
        ' flags keep their own positions and are not swapped.
        Dim serializer As New Xml.Serialization.XmlSerializer(GetType(CMDDeviceSwitchHostMode))
        Dim text As New IO.StringWriter()
        serializer.Serialize(text, CMDDeviceSwitchHostMode.Execute(1, USBHostMode.USB_HIDKB, True, False))
        Dim back As CMDDeviceSwitchHostMode = CType(serializer.Deserialize(New IO.StringReader(text.ToString())), CMDDeviceSwitchHostMode)
        Assert.Equal({"XUA-45001-3", "True", "False"}, {back.HostMode, back.SilentSwitch.ToString(), back.PermChange.ToString()})
    End Sub

    <Fact>
    Public Sub PairingImageRequested_ThenArrivesAsImageEvent()
        Dim received As Image = Nothing
        AddHandler engine.ScanToConnectImageRefresh, Sub(sender, img) received = img
        engine.Open()
        ' The request returns True at once, but the image only arrives later through the refresh
        ' event. Until then ScanToConnectImage stays Nothing.
        Assert.True(engine.UpdateScanToConnectImage(CMDGetPairingBarcode.Protocol.SSI_BT_LE, CMDGetPairingBarcode.DefaultOption.NotApplicaple, CMDGetPairingBarcode.ImageSize.Large))
        Assert.Null(engine.ScanToConnectImage)

        Dim path As String = IO.Path.GetTempFileName()
        Using bmp As New Bitmap(30, 20)
            bmp.Save(path, Imaging.ImageFormat.Png)
        End Using
        ' The driver raises the image event while Input runs, so received is already set when the
        ' asserts below run, and the engine's property holds that same object.
        CCoreScannerClass.Input("image " & path)
        IO.File.Delete(path)
        Assert.Equal(New Size(30, 20), received.Size)
        Assert.Same(received, engine.ScanToConnectImage)
    End Sub

    <Fact>
    Public Sub ScanReachesBarcodeRead_AndDecodes()
        Dim from As scanner = Nothing
        Dim data As BarcodeScanData = Nothing
        AddHandler engine.BarcodeRead, Sub(s, b)
                                           from = s
                                           data = b
                                       End Sub
        Attach("1")
        engine.Open()
        ' Type code 8 reads as UPCA. As in the BarcodeData theory, each of the two segments loses
        ' its first eight characters, and the rest joins as ABCDEF.
        CCoreScannerClass.Input("scan 1 8 12345678 ABC ^D12345678DEF")
        Assert.Equal(1, from.ScannerID)
        Assert.Equal("ABCDEF", data.BarcodeData())
        Assert.Equal(BarcodeDataType.UPCA, data.BarcodeType())
    End Sub

    <Fact>
    Public Sub PlugAndPlay_ReachesHandlersBeforeTheListChanges()
        Attach("1")
        engine.Open()
        Dim listedDuringEvent As New List(Of Integer)
        ' Added after Open, this handler records how many scanners are listed at the moment each
        ' event is raised.
        AddHandler engine.ScannerConnectionChange, Sub(s, connected) listedDuringEvent.Add(engine.NumberOfConnectedScanners)
        ' Clears the events from Open, so only scanner 2's attach and detach are checked.
        changes.Clear()

        Attach("2")
        Assert.Equal({1, 2}, IDs(engine.ConnectedScanners))
        CCoreScannerClass.Input("detach 2")
        Assert.Equal({1}, IDs(engine.ConnectedScanners))
        Assert.Equal({"2+", "2-"}, changes)
        ' The count is still 1 during the attach event and still 2 during the detach event. This
        ' means handlers run before the list is updated.
        Assert.Equal({1, 2}, listedDuringEvent)
    End Sub

    <Fact>
    Public Sub PartialDetach_RemovesNamedSubTypes_UntilAllNamedRemovesEntry_ThenItsScansAreDropped()
        Dim reads As Integer = 0
        AddHandler engine.BarcodeRead, Sub(s, b) reads += 1
        Attach("2 21 22")
        engine.Open()

        ' Naming sub-type 21 removes only that sub-type, and the entry stays with 22.
        CCoreScannerClass.Input("detach 2 21")
        Assert.Equal({22}, IDs(engine.ConnectedScanners.Single().ScannerTypes))
        ' Naming as many sub-types as are listed removes the entry, though the driver keeps
        ' scanner 2; its scans then find no entry and raise nothing.
        CCoreScannerClass.Input("detach 2 22")
        Assert.Equal(0, engine.NumberOfConnectedScanners)
        ' The scan still reaches the engine, but with no entry for scanner 2 it raises no
        ' BarcodeRead, so reads stays 0.
        CCoreScannerClass.Input("scan 2 8 12345678ABC")
        Assert.Equal(0, reads)
    End Sub

    <Theory>
    <InlineData("12345678 ABC ", "ABC")>
    <InlineData("12345678AB|12345678CD|", "ABCD")>
    <InlineData("12345678AB||12345678CD", "AB")>
    Public Sub BarcodeData_DropsEachSegmentsFirstEight_StopsAtEmptySegment(ByVal label As String, ByVal expected As String)
        ' Each "|" in the data becomes the ChrW(4) segment separator. In the third row the empty
        ' middle segment stops the read, so "12345678CD" is never reached and the result is "AB".
        ' The first row's result carries no spaces.
        Dim data As New BarcodeScanData With {.datalabel = label.Replace("|", ChrW(4))}
        Assert.Equal(expected, data.BarcodeData())
    End Sub

    <Theory>
    <InlineData(28, BarcodeDataType.QRCode)>
    <InlineData(99, BarcodeDataType.NotApplicable)>
    Public Sub BarcodeType_UnknownCodesReadAsZeroMember(ByVal code As Integer, ByVal expected As BarcodeDataType)
        ' 28 maps to QRCode. 99 is not a listed code and reads as NotApplicable.
        Assert.Equal(expected, New BarcodeScanData With {.datatype = code}.BarcodeType())
    End Sub

End Class
