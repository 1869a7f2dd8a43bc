' Treats a scanners XML element as a list of scanner items.
Imports System.Xml.Serialization

<XmlRoot("scanners")>
Public Class ScannersList
    Inherits List(Of scanner)

End Class
