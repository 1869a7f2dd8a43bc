' Maps an outArgs topology reply down through arg-xml to its scanners list.
Imports System.Xml.Serialization

<XmlRoot("outArgs")>
Public Class ScannerTopology
    <XmlElement("arg-xml")>
    Public FirstTier As ScannerData
End Class

<XmlRoot("arg-xml")>
Public Class ScannerData
    Public scanners As ScannersList
End Class
