' The hidden strings and values these readers stand for are not shipped with this project: every
' integer reads as 0 and every string as an empty string.
Namespace EmbeddedResources

    Friend Class EmbeddedStringReader
        Public Shared Function ReadString(ByVal index As Integer) As String
            Return ""
        End Function
    End Class

    Friend Class EmbeddedResourceReader
        Public Shared Function ReadInt32(ByVal index As Integer) As Integer
            Return 0
        End Function
    End Class

End Namespace
