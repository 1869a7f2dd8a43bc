Imports System.Xml.Serialization

''' <summary>
''' This class represents the usual construct used to pass data to/from the COM Server
''' </summary>
<XmlRoot("outArgs")>
<Serializable()>
Public Class ScannerPNPEvent

    <XmlElement("arg-xml")>
    Public EventData As ScannerPNPArguments

End Class


''' <summary>
''' Represents just the interesting parts of the underlying XML content
''' </summary>
<XmlRoot("arg-xml")>
<Serializable()>
Public Class ScannerPNPArguments

    ''' <summary>
    ''' Each scanner element inside the scanners wrapper becomes one list entry. Without the
    ''' wrapper the list stays Nothing.
    ''' </summary>
    <XmlArray("scanners")>
    <XmlArrayItem("scanner")>
    Public scanners As List(Of scanner)

    Public status As Integer

    <XmlIgnore>
    Public ReadOnly Property IsConnected As Boolean
        Get
            ' Connected only when status equals the stored reference value. Any other status
            ' reads as disconnected.
            Return status = EmbeddedResources.EmbeddedResourceReader.ReadInt32(384)
        End Get
    End Property

End Class
