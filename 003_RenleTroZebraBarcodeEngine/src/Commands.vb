Imports System.Xml.Serialization

<XmlRoot("inArgs")>
Public Class CMDGetDeviceTopology

    Public Function GetXml() As String
        ' Returns the stored XML text as is. No field of this class goes into it.
        Return EmbeddedResources.EmbeddedStringReader.ReadString(1226)
    End Function

End Class

<XmlRoot("inArgs")>
Public Class CMDRegisterForEvents

    ''' <summary>
    ''' Each string is written as its own arg-int element.
    ''' </summary>
    <XmlArray("cmdArgs")>
    <XmlArrayItem("arg-int")>
    Public cmdArgs As List(Of String)

End Class
