' Holds a deserialized scan record and turns its raw fields into the decoded barcode text and a
' known barcode type.
Imports System.Xml.Serialization

<Serializable(), XmlRoot("arg-xml")>
Public Class BarcodeData
    <XmlElement("scandata")>
    Public scandata As BarcodeScanData

End Class

<Serializable(), XmlRoot("scandata")>
Public Class BarcodeScanData
    Public modelnumber As String
    Public serialnumber As String
    Public GUID As String
    Public datatype As Int32
    Public datalabel As String
    Public rawdata As String


    Public Function BarcodeData() As String
        Dim barcoderesult As String = ""

        ' The label is split on Chr(4), and the first empty segment ends the loop, so nothing
        ' after it is read.
        For Each form As String In datalabel.Split({Chr(4)})
            If String.IsNullOrEmpty(form) Then
                Exit For
            Else
                ' The first eight characters of each segment are dropped before trimming and
                ' appending.
                barcoderesult &= form.Substring(8).Trim()
            End If

        Next
        Return barcoderesult
    End Function

    Public Function BarcodeType() As BarcodeDataType
        If [Enum].IsDefined(GetType(BarcodeDataType), datatype) Then
            Return CType(datatype, BarcodeDataType)
        Else
            ' Codes that the enum does not define become its zero value.
            Return 0
        End If
    End Function
End Class
