Imports System.Globalization

Namespace Global.RenleTro.Utility

  Public Module ArrayEx

    ''' <summary>
    ''' Up to Count elements from Start on; fewer when the array ends first.
    ''' </summary>
    Public Function GetSubset(Of T)(Values() As T, Start As Integer, Count As Integer) As T()
      Return Values.Skip(Start).Take(Count).ToArray()
    End Function

    ''' <summary>
    ''' Each element formatted with Format, joined by Separator.
    ''' </summary>
    Public Function AsString(Of T As IFormattable)(Values() As T, Format As String, Separator As String) As String
      Return String.Join(Separator, Values.Select(Function(V) V.ToString(Format, CultureInfo.InvariantCulture)))
    End Function

  End Module

End Namespace

Namespace Global.RenleTro.BasicLib.EncodingLib.NumericEncoding

  Public NotInheritable Class NumericEncoder

    ''' <summary>
    ''' Encodes a string of decimal digits as its number; False for any other character or a value
    ''' past ULong.
    ''' </summary>
    Public Shared Function TryEncode(Value As String, ByRef Encoded As ULong) As Boolean
      Return ULong.TryParse(Value, NumberStyles.None, CultureInfo.InvariantCulture, Encoded)
    End Function

  End Class

End Namespace
