Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace Global.RenleTro.Utility

    Public Module XmlUtility

        Public Function XmlSerialize(Of T)(ByVal value As T) As String
            Using writer As New StringWriter()
                Dim serializer As New XmlSerializer(GetType(T))
                serializer.Serialize(writer, value)
                Return writer.ToString()
            End Using
        End Function

        ''' <summary>
        ''' Scan labels separate their segments with Chr(4), which XML 1.0 does not allow, so the
        ''' reader does not check characters.
        ''' </summary>
        Public Function XmlDeserialize(Of T)(ByVal xml As String) As T
            Using reader As XmlReader = XmlReader.Create(New StringReader(xml), New XmlReaderSettings With {.CheckCharacters = False})
                Dim serializer As New XmlSerializer(GetType(T))
                Return CType(serializer.Deserialize(reader), T)
            End Using
        End Function

    End Module

End Namespace
