' Readers of the program's hidden values. The hidden data is not shipped with this project:
' every integer reads as 0 and every string as an empty string.

Friend NotInheritable Class EmbeddedData
    Public Shared Function ReadInt32(ByVal Index As Integer) As Integer
        Return 0
    End Function
End Class

Friend NotInheritable Class StringResources
    Public Shared Function GetString(ByVal Index As Integer) As String
        Return ""
    End Function
End Class
