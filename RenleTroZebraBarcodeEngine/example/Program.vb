' Example of the barcode engine library against the CoreScanner stand-in (stubs/CoreScanner).
' Reads one line at a time from the console. Lines for the engine:
'   open | close | scanners | quit
'   claim|release|aim-on|aim-off|trigger-pull|trigger-release|scan-enable|scan-disable|defaults|reboot ID
'   setaction ID ACTION             (an ActionCommand name, e.g. ThreeShortHigh)
'   hostmode ID MODE SILENT PERMANENT  (a USBHostMode name, then True/False twice)
'   pairing PROTOCOL OPTION SIZE    (CMDGetPairingBarcode enum names, e.g. SSI_BT_LE NotApplicaple Large)
' Any other line goes to the stand-in as what happens at the scanners:
'   attach ID [NESTED-ID ...] | detach ID [NESTED-ID ...] | scan ID DATATYPE LABEL | image PATH | devices
Imports RenleTro.Zebra.BarcodeEngine

Module Program

    Private WithEvents engine As New BarcodeEngine()

    Sub Main()
        Dim line As String = Console.ReadLine()
        Do While line IsNot Nothing AndAlso line.Trim() <> "quit"
            Console.WriteLine("> " & line)
            Console.WriteLine(Run(line.Trim().Split({" "c}, StringSplitOptions.RemoveEmptyEntries), line))
            line = Console.ReadLine()
        Loop
        engine.Close()
    End Sub

    Private Function Run(ByVal w As String(), ByVal line As String) As String
        Dim id As Integer = If(w.Length > 1, Val(w(1)), 0)
        Select Case If(w.Length = 0, "", w(0))
            Case "open" : Return "Open: " & engine.Open() & " scanner(s)"
            Case "close"
                engine.Close()
                Return "Close: " & engine.NumberOfConnectedScanners & " scanner(s) listed"
            Case "scanners"
                Return engine.NumberOfConnectedScanners & " scanner(s): " & String.Join("; ", engine.ConnectedScanners.Select(AddressOf Describe))
            Case "claim" : Return "DeviceClaim: " & engine.DeviceClaim(id)
            Case "release" : Return "DeviceRelease: " & engine.DeviceRelease(id)
            Case "aim-on" : Return "AIMOn: " & engine.AIMOn(id)
            Case "aim-off" : Return "AIMOff: " & engine.AIMOff(id)
            Case "trigger-pull" : Return "TriggerPull: " & engine.TriggerPull(id)
            Case "trigger-release" : Return "TriggerRelease: " & engine.TriggerRelease(id)
            Case "scan-enable" : Return "ScanEnable: " & engine.ScanEnable(id)
            Case "scan-disable" : Return "ScanDisable: " & engine.ScanDisable(id)
            Case "defaults" : Return "SetParameterDefaults: " & engine.SetParameterDefaults(id)
            Case "reboot" : Return "RebootScanner: " & engine.RebootScanner(id)
            Case "setaction"
                Return "SetAction: " & engine.SetAction(id, [Enum].Parse(GetType(ActionCommand), w(2)))
            Case "hostmode"
                Return "ChangeScannerHostMode: " & engine.ChangeScannerHostMode(id, [Enum].Parse(GetType(USBHostMode), w(2)), CBool(w(3)), CBool(w(4)))
            Case "pairing"
                Return "UpdateScanToConnectImage: " & engine.UpdateScanToConnectImage([Enum].Parse(GetType(CMDGetPairingBarcode.Protocol), w(1)),
                    [Enum].Parse(GetType(CMDGetPairingBarcode.DefaultOption), w(2)), [Enum].Parse(GetType(CMDGetPairingBarcode.ImageSize), w(3)))
            Case Else : Return "stand-in: " & CoreScanner.CCoreScannerClass.Input(line)
        End Select
    End Function

    Private Function Describe(ByVal s As scanner) As String
        Return "scanner " & s.ScannerID & " sub-types [" & String.Join(",", s.ScannerTypes.Select(Function(t) t.ScannerID)) & "]"
    End Function

    Private Sub engine_ScannerConnectionChange(ByVal Scanner As scanner, ByVal IsConnected As Boolean) Handles engine.ScannerConnectionChange
        Console.WriteLine("  event ScannerConnectionChange: {0}, connected {1} ({2} listed now)", Describe(Scanner), IsConnected, engine.NumberOfConnectedScanners)
    End Sub

    Private Sub engine_BarcodeRead(ByVal Scanner As scanner, ByVal Barcode As BarcodeScanData) Handles engine.BarcodeRead
        Console.WriteLine("  event BarcodeRead: scanner {0}, datatype {1} = {2}, BarcodeData() ""{3}""", Scanner.ScannerID, Barcode.datatype, Barcode.BarcodeType(), Barcode.BarcodeData())
    End Sub

    Private Sub engine_ScanToConnectImageRefresh(ByVal sender As Object, ByVal img As Drawing.Image) Handles engine.ScanToConnectImageRefresh
        Console.WriteLine("  event ScanToConnectImageRefresh: {0}x{1} image; ScanToConnectImage is it: {2}", img.Width, img.Height, engine.ScanToConnectImage Is img)
    End Sub

End Module
