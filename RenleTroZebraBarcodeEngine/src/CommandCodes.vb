Namespace Commands

    ' Commands that carry only a scanner ID (sent as CMDScannerID): the opcode alone selects the
    ' action. The opcodes are CoreScanner's.

    Public Class CMDDeviceClaim
        Public Const OpCode As Integer = 1500
    End Class

    Public Class CMDDeviceRelease
        Public Const OpCode As Integer = 1501
    End Class

    Public Class CMDAIMOff
        Public Const OpCode As Integer = 2002
    End Class

    Public Class CMDAIMOn
        Public Const OpCode As Integer = 2003
    End Class

    Public Class CMDTriggerPull
        Public Const OpCode As Integer = 2011
    End Class

    Public Class CMDTriggerRelease
        Public Const OpCode As Integer = 2012
    End Class

    Public Class CMDScanDisable
        Public Const OpCode As Integer = 2013
    End Class

    Public Class CMDScanEnable
        Public Const OpCode As Integer = 2014
    End Class

    Public Class CMDSetParameterDefaults
        Public Const OpCode As Integer = 2015
    End Class

    Public Class CMDRebootScanner
        Public Const OpCode As Integer = 2019
    End Class

    ''' <summary>
    ''' The REGISTER_FOR_EVENTS arguments for every event type: the number of event ids, then the
    ''' ids separated by commas (barcode 1, image 2, video 4, RMD 8, plug-and-play 16, other 32).
    ''' </summary>
    Public Class AllEvents
        Public Shared Function Execute() As List(Of String)
            Return New List(Of String) From {"6", "1,2,4,8,16,32"}
        End Function
    End Class

    Namespace Enumerations

        ''' <summary>
        ''' CoreScanner status codes.
        ''' </summary>
        Public Enum Response
            Success = 0
            Failure_Invalid_XML = 300
        End Enum

        Public Enum Constants
            Zero = 0
        End Enum

        ''' <summary>
        ''' Image event types: the pairing barcode arrives as a complete image.
        ''' </summary>
        Public Enum ImageType
            Scan_To_Connect_Barcode_Image = 1
        End Enum

    End Namespace

End Namespace
