''' <summary>
''' Holds the options for a pairing barcode request and turns them into an XML string. Execute only
''' builds a new instance from the three options. GetXml fills the CMDGetPairingBarcode resource
''' template with the integer values of the enums.
''' </summary>
Public Class CMDGetPairingBarcode

    Public Const OpCode As Integer = 1005

    ''' <summary>
    ''' Always passed as the first template argument, ahead of the three option values.
    ''' </summary>
    Private Const CommandAttributeValue As Integer = 3

    Public prot As Protocol
    Public dOption As DefaultOption
    Public size As ImageSize

    Public Sub New()

    End Sub

    Public Sub New(ByVal prot As Protocol, ByVal dOption As DefaultOption, ByVal size As ImageSize)
        Me.prot = prot
        Me.dOption = dOption
        Me.size = size

    End Sub

    Public Shared Function Execute(ByVal prot As Protocol, ByVal dOption As DefaultOption, ByVal size As ImageSize) As CMDGetPairingBarcode
        Return New CMDGetPairingBarcode(prot, dOption, size)
    End Function

    ''' <summary>
    ''' The numbers are not sequential. GetXml sends the number itself, so SSI_BT_LE becomes 23.
    ''' </summary>
    Public Enum Protocol
        Legacy = 1
        SerialPortProfile_SPP = 14
        HumanInterfaceDevice_HID = 17
        SSIBTClassic_NonDiscoverable = 22
        SSI_BT_LE = 23
        SSI_BT_wMFi_iOS_Support = 19
    End Enum

    Public Enum ImageSize
        Small = 1
        Medium = 2
        Large = 3
    End Enum

    Public Enum DefaultOption
        NotApplicaple = 0
        SetFactoryDefaults = 1
        RestoreFactoryDefaults = 2
    End Enum

    Public Function GetXml() As String
        Return String.Format(My.Resources.CMDGetPairingBarcode, CommandAttributeValue, CInt(prot), CInt(dOption), CInt(size))
    End Function

End Class
