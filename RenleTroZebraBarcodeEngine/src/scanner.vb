Imports System.Xml.Serialization

''' <summary>
''' One scanner element of CoreScanner's scanner-list XML. The scanner elements nested in its own
''' scanners element are its sub-types.
''' </summary>
<XmlRoot("scanner")>
Public Class scanner

    <XmlElement("scannerID")>
    Public ScannerID As Integer

    <XmlArray("scanners")>
    <XmlArrayItem("scanner")>
    Public ScannerTypes As New List(Of scanner)

    ''' <summary>
    ''' Scanners are the same when their IDs are, so List.Remove finds a sub-type by its ID.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim other As scanner = TryCast(obj, scanner)
        Return other IsNot Nothing AndAlso other.ScannerID = ScannerID
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return ScannerID
    End Function

End Class
