Imports System.Xml.Serialization

''' <summary>
''' Class used to serialize and execute scanner changes into alternate USB host modes
''' </summary>
Public Class CMDDeviceSwitchHostMode

    Public Const OpCode As Integer = 6200

    ''' <summary>
    ''' swtich to IBM 4683 USB HID format
    ''' </summary>
    Public Const USB_IBMHID As String = "XUA-45001-1"
    ''' <summary>
    ''' Switch to a format used by the IBM terminator/tank products
    ''' </summary>
    Public Const USB_IBMTT As String = "XUA-45001-2"
    ''' <summary>
    ''' Switch to the USB Human interface device profile import for keyboard
    ''' </summary>
    Public Const USB_HIDKB As String = "XUA-45001-3"
    ''' <summary>
    ''' Switch to USB OPOS interface (for use with custom POS device integrations)
    ''' </summary>
    Public Const USB_OPOS As String = "XUA-45001-8"
    ''' <summary>
    ''' Switch to a 32 bit serial profile, with image capture available (powered device type operations)
    ''' </summary>
    Public Const USB_SNAPIwImaging As String = "XUA-45001-9"
    ''' <summary>
    ''' Switch to a 32 bit serial profile, without image capture available (Battery powered devices for non image capture operations
    ''' </summary>
    Public Const USB_SNAPINoImaging As String = "XUA-45001-10"
    ''' <summary>
    ''' Switch to a usb com port ported to expose serial communications via USB 
    ''' </summary>
    Public Const USB_CDCSerialEmulation As String = "XUA-45001-11"

    ''' <summary>
    ''' Scanner target
    ''' </summary>
    <XmlElement(Order:=1)>
    Public scannerID As Integer

    ''' <summary>
    ''' Xml packet identifying the desired USB enumeration type
    ''' </summary>
    <XmlElement("arg-string", Order:=2)>
    Public HostMode As String

    ''' <summary>
    ''' Xml packet identifying whether or not the switch request is made quiet (will not cycle the active file descriptors)
    ''' </summary>
    <XmlElement("arg-bool", Order:=3)>
    Public SilentSwitch As Boolean

    ''' <summary>
    ''' Xml parameter representing whether or not the switch is performed as a volatile or non volatile operation (If it is permanent, upon powering off or losing connection, the device will stick with the active server configuration
    ''' </summary>
    <XmlElement("arg-bool", Order:=4)>
    Public PermChange As Boolean

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor. This one leaves HostMode as Nothing
    ''' and both flags False.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal newScannerId As Int32, ByVal newHostMode As USBHostMode, ByVal Silent As Boolean, ByVal Permanent As Boolean)
        Me.scannerID = newScannerId
        ' The stored value is the code string, not the enum, so serializing or formatting writes
        ' the code directly.
        Me.HostMode = GetUsbHostString(newHostMode)
        SilentSwitch = Silent
        PermChange = Permanent
    End Sub

    Public Shared Function Execute(ByVal ScannerId As Int32, ByVal HostMode As USBHostMode, ByVal Silent As Boolean, ByVal Permanent As Boolean) As CMDDeviceSwitchHostMode
        Return New CMDDeviceSwitchHostMode(ScannerId, HostMode, Silent, Permanent)
    End Function

    Private Function GetUsbHostString(ByVal input As USBHostMode) As String
        Select Case input
            Case USBHostMode.USB_IBMHID
                Return USB_IBMHID
            Case USBHostMode.USB_IBMTT
                Return USB_IBMTT
            Case USBHostMode.USB_HIDKB
                Return USB_HIDKB
            Case USBHostMode.USB_OPOS
                Return USB_OPOS
            Case USBHostMode.USB_SNAPIwImaging
                Return USB_SNAPIwImaging
            Case USBHostMode.USB_SNAPINoImaging
                Return USB_SNAPINoImaging
            Case USBHostMode.USB_CDCSerialEmulation
                Return USB_CDCSerialEmulation
            ' Any value not listed above becomes the SNAPI-without-imaging code instead of raising
            ' an error.
            Case Else
                Return USB_SNAPINoImaging
        End Select
    End Function

    Public Function GetXml() As String
		' Placeholders are filled in order: {0} scanner, {1} host mode code, {2} silent, {3}
		' permanent. The Booleans are formatted by Boolean.ToString, so they appear as "True" or
		' "False".
		Return String.Format(My.Resources.CMDDeviceSwitchHostMode, scannerID, HostMode, SilentSwitch, PermChange)
    End Function

End Class
