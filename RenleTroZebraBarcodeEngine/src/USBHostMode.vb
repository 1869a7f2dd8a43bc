''' <summary>
''' The USB host modes a scanner can be switched to (CMDDeviceSwitchHostMode gives each its code);
''' each value is the last number of its code.
''' </summary>
Public Enum USBHostMode
    USB_IBMHID = 1
    USB_IBMTT = 2
    USB_HIDKB = 3
    USB_OPOS = 8
    USB_SNAPIwImaging = 9
    USB_SNAPINoImaging = 10
    USB_CDCSerialEmulation = 11
End Enum
