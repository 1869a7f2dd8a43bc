' Stand-in for the Zebra CoreScanner driver, which the barcode engine reaches through COM as
' CoreScanner.CCoreScannerClass and which is not to be had here. As the real driver, one driver
' serves the whole process: it keeps the attached scanners, and each CCoreScannerClass is a client
' of it that opens, registers for event types and receives those events. Scanners, scans and
' pairing images come only from lines a person hands to Input (the example reads them from the
' console). Opcodes, status codes and event numbers are CoreScanner's own; answers are written in
' its XML formats (outArgs/arg-xml/scanners/scanner/scannerID, scandata).
Imports System.Xml

''' <summary>
''' The scanner types a client asks Open for.
''' </summary>
Public Enum API_TYPE As Short
    SSI_SNAPI = 2
End Enum

Public Class CCoreScannerClass

    Public Event BarcodeEvent(ByVal eventType As Short, ByRef pscanData As String)
    Public Event PNPEvent(ByVal eventType As Short, ByRef ppnpData As String)
    Public Event ImageEvent(ByVal eventType As Short, ByVal size As Integer, ByVal imageFormat As Short, ByRef sfimageData As Object, ByRef pScannerData As String)

    ' Opcodes.
    Private Const REGISTER_FOR_EVENTS As Integer = 1001
    Private Const GET_PAIRING_BARCODE As Integer = 1005
    Private Const CLAIM_DEVICE As Integer = 1500
    Private Const RELEASE_DEVICE As Integer = 1501
    Private Const DEVICE_AIM_OFF As Integer = 2002
    Private Const DEVICE_AIM_ON As Integer = 2003
    Private Const DEVICE_PULL_TRIGGER As Integer = 2011
    Private Const DEVICE_RELEASE_TRIGGER As Integer = 2012
    Private Const DEVICE_SCAN_DISABLE As Integer = 2013
    Private Const DEVICE_SCAN_ENABLE As Integer = 2014
    Private Const DEVICE_SET_PARAMETER_DEFAULTS As Integer = 2015
    Private Const REBOOT_SCANNER As Integer = 2019
    Private Const GET_DEVICE_TOPOLOGY As Integer = 5006
    Private Const SET_ACTION As Integer = 6000
    Private Const DEVICE_SWITCH_HOST_MODE As Integer = 6200

    ' Status codes.
    Private Const SUCCESS As Integer = 0
    Private Const STATUS_LOCKED As Integer = 10
    Private Const ERROR_INCORRECT_NUMBER_OF_TYPES As Integer = 106
    Private Const ERROR_INVALID_ARG As Integer = 107
    Private Const ERROR_INVALID_SCANNERID As Integer = 108
    Private Const ERROR_INVALID_OPCODE As Integer = 113
    Private Const ERROR_ALREADY_OPENED As Integer = 200
    Private Const ERROR_ALREADY_CLOSED As Integer = 201
    Private Const ERROR_CLOSED As Integer = 202
    Private Const ERROR_INVALID_INXML As Integer = 300

    ' Event ids a client registers for, and event types.
    Private Const SUBSCRIBE_BARCODE As Integer = 1
    Private Const SUBSCRIBE_IMAGE As Integer = 2
    Private Const SUBSCRIBE_PNP As Integer = 16
    Private Const SCANNER_DECODE_GOOD As Short = 1
    Private Const SCANNER_ATTACHED As Short = 0
    Private Const SCANNER_DETACHED As Short = 1
    Private Const IMAGE_COMPLETE As Short = 1

    Private Class Device
        Public ID As Integer
        Public Nested As New List(Of Integer)
        Public HostMode As String = "default"
        Public ScanEnabled As Boolean = True
        Public AimOn As Boolean
        Public TriggerPulled As Boolean
        Public LastAction As String = "none"
        Public ClaimedBy As CCoreScannerClass
    End Class

    ' The driver, shared by every client in the process.
    Private Shared ReadOnly attached As New SortedDictionary(Of Integer, Device)
    Private Shared ReadOnly clients As New List(Of CCoreScannerClass)

    ' This client's registered event ids.
    Private ReadOnly registered As New List(Of Integer)

#Region "Client"

    Public Sub Open(ByVal appHandle As Integer, ByVal sfScannerTypesArray As Short(), ByVal lengthOfScannerTypes As Short, ByRef status As Integer)
        If clients.Contains(Me) Then
            status = ERROR_ALREADY_OPENED
        ElseIf sfScannerTypesArray Is Nothing OrElse sfScannerTypesArray.Length <> lengthOfScannerTypes Then
            status = ERROR_INCORRECT_NUMBER_OF_TYPES
        Else
            clients.Add(Me)
            status = SUCCESS
        End If
    End Sub

    Public Sub Close(ByVal appHandle As Integer, ByRef status As Integer)
        If Not clients.Remove(Me) Then
            status = ERROR_ALREADY_CLOSED
            Return
        End If
        registered.Clear()
        For Each d As Device In attached.Values.Where(Function(x) x.ClaimedBy Is Me)
            d.ClaimedBy = Nothing
        Next
        status = SUCCESS
    End Sub

    Public Sub GetScanners(ByRef numberOfScanners As Short, ByVal sfScannerIDList As Integer(), ByRef outXML As String, ByRef status As Integer)
        If Not clients.Contains(Me) Then
            status = ERROR_CLOSED
            Return
        End If
        numberOfScanners = CShort(attached.Count)
        attached.Keys.Take(sfScannerIDList.Length).ToArray().CopyTo(sfScannerIDList, 0)
        outXML = ScannerList()
        status = SUCCESS
    End Sub

    Public Sub ExecCommand(ByVal opcode As Integer, ByRef inXML As String, ByRef outXML As String, ByRef status As Integer)
        outXML = ""
        If Not clients.Contains(Me) Then
            status = ERROR_CLOSED
            Return
        End If
        If opcode = GET_DEVICE_TOPOLOGY Then
            ' Takes no arguments, so its inXML is not read.
            outXML = ScannerList()
            status = SUCCESS
            Return
        End If

        Dim args As XElement
        Try
            args = XElement.Parse(inXML)
        Catch ex As XmlException
            status = ERROR_INVALID_INXML
            Return
        End Try
        ' The arg-int, arg-string, arg-bool ... values in their order.
        Dim values As List(Of String) = args.Descendants().Where(Function(e) e.Name.LocalName.StartsWith("arg-")).Select(Function(e) e.Value).ToList()

        Select Case opcode
            Case REGISTER_FOR_EVENTS
                ' The number of event ids, then the ids separated by commas; further values are
                ' not read.
                If values.Count < 2 Then
                    status = ERROR_INVALID_ARG
                Else
                    registered.AddRange(values(1).Split(","c).Select(AddressOf Integer.Parse))
                    status = SUCCESS
                End If
            Case GET_PAIRING_BARCODE
                ' The number of values (3), then protocol, default option and image size. The
                ' image arrives later as an image event, from a file the person names.
                status = If(values.Count = 2 AndAlso values(1).Split(","c).Length = 3, SUCCESS, ERROR_INVALID_ARG)
            Case Else
                Dim id As Integer
                Dim d As Device = Nothing
                If Not Integer.TryParse(args.Element("scannerID")?.Value, id) OrElse Not attached.TryGetValue(id, d) Then
                    status = ERROR_INVALID_SCANNERID
                Else
                    status = ScannerCommand(d, opcode, values)
                End If
        End Select
    End Sub

    Private Function ScannerCommand(ByVal d As Device, ByVal opcode As Integer, ByVal values As List(Of String)) As Integer
        ' A scanner claimed by another client takes no commands from this one.
        If d.ClaimedBy IsNot Nothing AndAlso d.ClaimedBy IsNot Me Then Return STATUS_LOCKED
        Select Case opcode
            Case CLAIM_DEVICE
                d.ClaimedBy = Me
            Case RELEASE_DEVICE
                d.ClaimedBy = Nothing
            Case DEVICE_AIM_ON, DEVICE_AIM_OFF
                d.AimOn = (opcode = DEVICE_AIM_ON)
            Case DEVICE_PULL_TRIGGER, DEVICE_RELEASE_TRIGGER
                d.TriggerPulled = (opcode = DEVICE_PULL_TRIGGER)
            Case DEVICE_SCAN_ENABLE, DEVICE_SCAN_DISABLE
                d.ScanEnabled = (opcode = DEVICE_SCAN_ENABLE)
            Case DEVICE_SET_PARAMETER_DEFAULTS
                d.HostMode = "default"
            Case REBOOT_SCANNER
                ' A restarted scanner has dropped its claim, its aim and its trigger.
                d.ClaimedBy = Nothing
                d.AimOn = False
                d.TriggerPulled = False
            Case SET_ACTION
                If values.Count <> 1 Then Return ERROR_INVALID_ARG
                d.LastAction = values(0)
            Case DEVICE_SWITCH_HOST_MODE
                ' Host mode code, silent switch, permanent change.
                If values.Count <> 3 Then Return ERROR_INVALID_ARG
                d.HostMode = String.Format("{0} (silent {1}, permanent {2})", values(0), values(1), values(2))
            Case Else
                Return ERROR_INVALID_OPCODE
        End Select
        Return SUCCESS
    End Function

#End Region

#Region "Device side: input from a person"

    ''' <summary>
    ''' One line from a person, standing for what happens at the scanners:
    '''   attach ID [NESTED-ID ...]   scanner ID is plugged in, or gains the nested scanners named
    '''   detach ID [NESTED-ID ...]   scanner ID is unplugged, or only the nested scanners named
    '''   scan ID DATATYPE LABEL      scanner ID decodes LABEL (^D in it stands for Chr(4))
    '''   image PATH                  a pairing-barcode image arrives, read from the file PATH
    '''   devices                     lists the attached scanners and their state
    ''' Returns what the driver did.
    ''' </summary>
    Public Shared Function Input(ByVal line As String) As String
        Dim words As String() = line.Trim().Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        Try
            Select Case If(words.Length = 0, "", words(0).ToLowerInvariant())
                Case "attach", "detach"
                    Dim nested As List(Of Integer) = words.Skip(2).Select(AddressOf Integer.Parse).ToList()
                    If words(0).ToLowerInvariant() = "attach" Then Return Attach(Integer.Parse(words(1)), nested)
                    Return Detach(Integer.Parse(words(1)), nested)
                Case "scan"
                    Dim parts As String() = line.Trim().Split({" "c}, 4)
                    Return Scan(Integer.Parse(parts(1)), Integer.Parse(parts(2)), parts(3).Replace("^D", ChrW(4)))
                Case "image"
                    Dim bytes As Byte() = IO.File.ReadAllBytes(line.Trim().Substring(5).Trim())
                    ' The file's format is not looked at: imageFormat 0.
                    Notify(SUBSCRIBE_IMAGE, Sub(c) c.OnImage(IMAGE_COMPLETE, bytes.Length, 0, bytes, ""))
                    Return String.Format("pairing image of {0} bytes sent", bytes.Length)
                Case "devices"
                    If attached.Count = 0 Then Return "no scanners attached"
                    Return String.Join(Environment.NewLine, attached.Values.Select(Function(d) String.Format(
                        "scanner {0}: nested [{1}], host mode {2}, scanning {3}, aim {4}, trigger {5}, last action {6}, {7}",
                        d.ID, String.Join(",", d.Nested), d.HostMode, If(d.ScanEnabled, "enabled", "disabled"), If(d.AimOn, "on", "off"),
                        If(d.TriggerPulled, "pulled", "released"), d.LastAction, If(d.ClaimedBy Is Nothing, "not claimed", "claimed"))))
                Case Else
                    Return "unknown input: " & line
            End Select
        Catch ex As Exception
            Return "cannot read input '" & line & "': " & ex.Message
        End Try
    End Function

    Private Shared Function Attach(ByVal id As Integer, ByVal nested As List(Of Integer)) As String
        Dim d As Device = Nothing
        If Not attached.TryGetValue(id, d) Then
            d = New Device With {.ID = id}
            attached.Add(id, d)
        End If
        d.Nested.AddRange(nested.Except(d.Nested).ToList())
        Dim xml As String = PnpXml(id, d.Nested, SCANNER_ATTACHED)
        Notify(SUBSCRIBE_PNP, Sub(c) c.OnPnp(SCANNER_ATTACHED, xml))
        Return String.Format("scanner {0} attached, nested [{1}]", id, String.Join(",", d.Nested))
    End Function

    Private Shared Function Detach(ByVal id As Integer, ByVal nested As List(Of Integer)) As String
        Dim d As Device = Nothing
        If Not attached.TryGetValue(id, d) Then Return "no scanner " & id & " attached"
        Dim gone As List(Of Integer)
        If nested.Count = 0 Then
            gone = d.Nested.ToList()
            attached.Remove(id)
        Else
            gone = d.Nested.Intersect(nested).ToList()
            d.Nested.RemoveAll(AddressOf gone.Contains)
        End If
        Dim xml As String = PnpXml(id, gone, SCANNER_DETACHED)
        Notify(SUBSCRIBE_PNP, Sub(c) c.OnPnp(SCANNER_DETACHED, xml))
        If nested.Count = 0 Then Return "scanner " & id & " detached"
        Return String.Format("scanner {0}: nested [{1}] detached", id, String.Join(",", gone))
    End Function

    Private Shared Function Scan(ByVal id As Integer, ByVal datatype As Integer, ByVal label As String) As String
        Dim d As Device = Nothing
        If Not attached.TryGetValue(id, d) Then Return "no scanner " & id & " attached"
        If Not d.ScanEnabled Then Return "scanner " & id & " has scanning disabled: nothing decoded"
        Dim xml As String = Text(New XElement("outArgs", New XElement("scannerID", id),
            New XElement("arg-xml", New XElement("scandata",
                New XElement("datatype", datatype), New XElement("datalabel", label), New XElement("rawdata", label)))))
        Notify(SUBSCRIBE_BARCODE, Sub(c) c.OnBarcode(SCANNER_DECODE_GOOD, xml))
        Return "scanner " & id & " decoded a label"
    End Function

#End Region

#Region "XML and events"

    Private Shared Function ScannerXml(ByVal id As Integer, ByVal nested As IEnumerable(Of Integer)) As XElement
        Return New XElement("scanner", New XElement("scannerID", id),
            New XElement("scanners", nested.Select(Function(n) New XElement("scanner", New XElement("scannerID", n)))))
    End Function

    Private Shared Function ScannerList() As String
        Return Text(New XElement("outArgs", New XElement("arg-xml",
            New XElement("scanners", attached.Values.Select(Function(d) ScannerXml(d.ID, d.Nested))))))
    End Function

    ''' <summary>
    ''' The status element carries the change as its event type (SCANNER_ATTACHED or
    ''' SCANNER_DETACHED).
    ''' </summary>
    Private Shared Function PnpXml(ByVal id As Integer, ByVal nested As IEnumerable(Of Integer), ByVal change As Short) As String
        Return Text(New XElement("outArgs", New XElement("arg-xml",
            New XElement("scanners", ScannerXml(id, nested)), New XElement("status", change))))
    End Function

    ''' <summary>
    ''' Scan labels may hold Chr(4), which XML 1.0 does not allow: written unchecked, as a
    ''' character reference.
    ''' </summary>
    Private Shared Function Text(ByVal xml As XElement) As String
        Dim sb As New System.Text.StringBuilder()
        Using w As XmlWriter = XmlWriter.Create(sb, New XmlWriterSettings With {.CheckCharacters = False, .OmitXmlDeclaration = True})
            xml.WriteTo(w)
        End Using
        Return sb.ToString()
    End Function

    Private Shared Sub Notify(ByVal subscription As Integer, ByVal raise As Action(Of CCoreScannerClass))
        For Each c As CCoreScannerClass In clients.ToList()
            If c.registered.Contains(subscription) Then raise(c)
        Next
    End Sub

    Private Sub OnPnp(ByVal eventType As Short, ByVal xml As String)
        RaiseEvent PNPEvent(eventType, xml)
    End Sub

    Private Sub OnBarcode(ByVal eventType As Short, ByVal xml As String)
        RaiseEvent BarcodeEvent(eventType, xml)
    End Sub

    Private Sub OnImage(ByVal eventType As Short, ByVal size As Integer, ByVal format As Short, ByVal data As Object, ByVal info As String)
        RaiseEvent ImageEvent(eventType, size, format, data, info)
    End Sub

#End Region

End Class
