' Builds scanner-addressed command payloads: CMDScannerID serializes only the scanner ID under
' inArgs, while CMDSetAction holds an ID and an action and produces its XML by filling an embedded
' format string.
Imports System.Xml.Serialization

<XmlRoot("inArgs")>
Public Class CMDScannerID

    <XmlElement("scannerID")>
    Public scannerID As Integer

    ''' <summary>
    ''' XmlSerializer needs this parameterless constructor to create instances.
    ''' </summary>
    Sub New()

    End Sub

    Sub New(ScannerID As Integer)
        Me.scannerID = ScannerID
    End Sub

    Public Shared Function Execute(ByVal ScannerID As Integer) As CMDScannerID
        Return New CMDScannerID(ScannerID)
    End Function

End Class

Public Class CMDSetAction

    Public Const OpCode As Integer = 6000

    Public scannerID As Integer

    <XmlElement("arg-int")>
    Public Action As ActionCommand

    Sub New()

    End Sub

    Sub New(ScannerId As Integer, Action As ActionCommand)
        Me.scannerID = ScannerId
        Me.Action = Action
    End Sub

    Public Shared Function Execute(ByVal ScannerId As Integer, ByVal Action As ActionCommand) As CMDSetAction
        Return New CMDSetAction(ScannerId, Action)
    End Function

    Public Function GetXml() As String
        ' Format argument 0 receives the scanner ID and argument 1 receives the action's integer
        ' value.
        Return String.Format(EmbeddedResources.EmbeddedStringReader.ReadString(1261), scannerID, CInt(Action))
    End Function

End Class
