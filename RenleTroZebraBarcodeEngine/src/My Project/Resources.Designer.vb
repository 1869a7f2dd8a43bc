' Written by hand in place of the generated designer file: My.Resources with the project's own
' strings from Resources.resx beside it.
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("RenleTro.Zebra.BarcodeEngine.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>
        ''' CoreScanner inXML of GET_PAIRING_BARCODE: {0} command attribute, {1} protocol, {2} default
        ''' option, {3} image size.
        ''' </summary>
        Friend ReadOnly Property CMDGetPairingBarcode() As String
            Get
                Return ResourceManager.GetString("CMDGetPairingBarcode")
            End Get
        End Property

        ''' <summary>
        ''' CoreScanner inXML of DEVICE_SWITCH_HOST_MODE: {0} scanner, {1} host mode code, {2} silent,
        ''' {3} permanent.
        ''' </summary>
        Friend ReadOnly Property CMDDeviceSwitchHostMode() As String
            Get
                Return ResourceManager.GetString("CMDDeviceSwitchHostMode")
            End Get
        End Property

    End Module

End Namespace
