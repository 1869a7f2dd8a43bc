' Defines XML-serializable command payloads rooted at inArgs, each pairing a numeric OpCode with a
' factory; the topology command returns ready-made XML read from an embedded string resource
' instead of serializing itself.
Imports System.Xml.Serialization

<XmlRoot("inArgs")>
Public Class CMDGetDeviceTopology

    Public Const OpCode As Integer = 5006

    Public Shared Function Execute() As CMDGetDeviceTopology
        Return New CMDGetDeviceTopology()
    End Function

    Public Function GetXml() As String
        Return EmbeddedResources.EmbeddedStringReader.ReadString(1226)
    End Function

End Class

<XmlRoot("inArgs")>
Public Class CMDRegisterForEvents

    Public Const OpCode As Integer = 1001

    Public Shared Function Execute() As CMDRegisterForEvents
        Return New CMDRegisterForEvents()
    End Function

    ''' <summary>
    ''' Serialized as a cmdArgs element holding one arg-int child per list entry.
    ''' </summary>
    <XmlArray("cmdArgs")>
    <XmlArrayItem("arg-int")>
    Public cmdArgs As List(Of String)

End Class
