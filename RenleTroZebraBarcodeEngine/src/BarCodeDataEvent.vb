' Maps an XML outArgs message to a scanner ID and its barcode payload.
Imports System.Xml.Serialization

<Serializable()> <XmlRoot("outArgs")>
Public Class BarCodeDataEvent
    Public scannerID As Int32
    <XmlElement("arg-xml")>
    Public Data As BarcodeData
End Class
