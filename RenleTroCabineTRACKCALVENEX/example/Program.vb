Imports System.Globalization
Imports RenleTro.CabineTRACK.CALVENEX

''' <summary>
''' Reads one command a line (or one from the command line) and prints what the library gives:
'''   fields Filter ProcCode ItemNumber MfrCode PlantCode StationId yyyy-MM-dd Shift SerialNumber
'''   uri URI | hex HEX | words PC EPCWORD… | data WORD×8 | raw RAWURI
'''   item ITEMNUMBER | station N | plant N | pc HEXPC | filter N | afi N
'''   compare HEX|nothing HEX|nothing
''' </summary>
Module Program

  ''' <summary>
  ''' Command-line arguments are joined with spaces and run as one command. Without arguments, each
  ''' line of standard input is a command.
  ''' </summary>
  Sub Main(args As String())
    If args.Length > 0 Then
      Run(String.Join(" ", args))
      Return
    End If

    Dim Line As String = Console.ReadLine()
    ' ReadLine returns Nothing at end of input, which ends the loop. Blank lines still reach Run,
    ' which ignores them.
    While Line IsNot Nothing
      Run(Line)
      Line = Console.ReadLine()
    End While
  End Sub

  Private Sub Run(Line As String)
    ' RemoveEmptyEntries collapses repeated spaces, so "hex   ABCD" still gives exactly two words.
    Dim Words() As String = Line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
    If Words.Length = 0 Then Return
    ' Rest is everything after the command word, trimmed. For example, "  uri   a b " gives "a b".
    ' This works because Words(0) is also the first token of the trimmed line.
    Dim Rest As String = Line.Trim().Substring(Words(0).Length).Trim()
    Console.WriteLine("> " & Line.Trim())

    Try
      ' Command words are matched case-insensitively, so "HEX" and "hex" take the same branch.
      Select Case Words(0).ToLowerInvariant()
        Case "fields"
          ' Arguments are positional, Words(1) to Words(9). Fewer than nine throws
          ' IndexOutOfRangeException, which the Catch below prints. The date must match
          ' ShiftDateFormat exactly under the invariant culture.
          Show(New CALVENEX96(CType(Byte.Parse(Words(1)), CALVENEX96.FilterValues), CType(Byte.Parse(Words(2)), CALVENEX96.ProcessCodes),
              Words(3), Byte.Parse(Words(4)), Byte.Parse(Words(5)), Byte.Parse(Words(6)),
              DateTime.ParseExact(Words(7), CALVENEX96.ShiftDateFormat, CultureInfo.InvariantCulture), Byte.Parse(Words(8)), UShort.Parse(Words(9))))
        Case "uri"
          Dim Tag As CALVENEX96 = Nothing
          ' The Try form prints True or False first. The throwing form on the next line is then
          ' run on the same text, so its exception also shows.
          Console.WriteLine("  TryParseTagEncodingURI: {0}", CALVENEX96.TryParseTagEncodingURI(Rest, Tag))
          Show(CALVENEX96.ParseTagEncodingURI(Rest))
        Case "hex"
          Show(CALVENEX96.TryConvertTagHexToCALVENEX96(Rest))
        Case "words"
          ' Every word is read as hex. The first is the PC and the rest are EPC words, so "words
          ' 3107 …" gives Data(0) = &H3107. With no words, Data(0) throws.
          Dim Data() As UShort = Words.Skip(1).Select(Function(W) Convert.ToUInt16(W, 16)).ToArray()
          Show(CALVENEX96.TryConvertTagDataToCALVENEX96(Data(0), Data.Skip(1).ToArray()))
        Case "data"
          ' Unlike "words", the whole array is passed in one piece, with the PC as its first
          ' element.
          Show(CALVENEX96.TryConvertTagDataToCALVENEX96(Words.Skip(1).Select(Function(W) Convert.ToUInt16(W, 16)).ToArray()))
        Case "raw"
          Show(CALVENEX96.TryConvertRawURItoCALVENEX96(Rest))
        Case "item"
          Console.WriteLine("  IsValidItemNumber: {0}", CALVENEX96.IsValidItemNumber(Rest))
        Case "station"
          ' Byte.Parse throws OverflowException above 255, so "station 300" prints that exception.
          Console.WriteLine("  IsValidStationId: {0}", CALVENEX96.IsValidStationId(Byte.Parse(Rest)))
        Case "plant"
          Console.WriteLine("  IsValidPlantCode: {0}", CALVENEX96.IsValidPlantCode(Byte.Parse(Rest)))
        Case "pc"
          Dim PC As UShort = Convert.ToUInt16(Rest, 16)
          Console.WriteLine("  IsValidGen2PC: {0}  Gen2PCToFilterValue: {1}", CALVENEX96.IsValidGen2PC(PC), CALVENEX96.Gen2PCToFilterValue(PC))
        Case "filter"
          ' The decimal byte is cast to the enum without checking that the value is defined.
          Dim Filter As CALVENEX96.FilterValues = CType(Byte.Parse(Rest), CALVENEX96.FilterValues)
          Console.WriteLine("  FilterValueToAFI: {0}  FilterValueToGen2PC: {1:X4}", CALVENEX96.FilterValueToAFI(Filter), CALVENEX96.FilterValueToGen2PC(Filter))
        Case "afi"
          Console.WriteLine("  AFIToFilterValue: {0}", CALVENEX96.AFIToFilterValue(Byte.Parse(Rest)))
        Case "compare"
          ' "nothing" in either position gives a Nothing tag, so Compare can be tried with null
          ' arguments. A missing second argument throws IndexOutOfRangeException.
          Dim A As CALVENEX96 = ReadTag(Words(1)), B As CALVENEX96 = ReadTag(Words(2))
          Console.WriteLine("  A.CompareTo(B): {0}  A.Equals(B): {1}  Compare(A, B): {2}",
              Value(Function() A.CompareTo(B)), Value(Function() A.Equals(B)), CALVENEX96.Compare(A, B))
        Case Else
          Console.WriteLine("  unknown command")
      End Select
    Catch ex As Exception
      ' An exception ends only the current command, and the input loop goes on to the next line.
      Console.WriteLine("  {0}: {1}", ex.GetType().Name, ex.Message)
    End Try
  End Sub

  Private Function ReadTag(Text As String) As CALVENEX96
    Return If(Text.ToLowerInvariant() = "nothing", Nothing, CALVENEX96.TryConvertTagHexToCALVENEX96(Text))
  End Function

  ''' <summary>
  ''' The value, or the exception that reading it threw.
  ''' </summary>
  Private Function Value(Read As Func(Of Object)) As String
    Try
      ' The invariant culture keeps dates and numbers printed the same on every machine. Read runs
      ' inside Try, so an exception becomes the printed value.
      Return String.Format(CultureInfo.InvariantCulture, "{0}", Read())
    Catch ex As Exception
      Return String.Format("{0}: {1}", ex.GetType().Name, ex.Message)
    End Try
  End Function

  Private Sub Field(Name As String, Read As Func(Of Object))
    ' Each property is read separately, so one that throws does not stop the others from being
    ' listed.
    Console.WriteLine("  {0}: {1}", Name, Value(Read))
  End Sub

  Private Sub Show(Tag As CALVENEX96)
    If Tag Is Nothing Then
      Console.WriteLine("  Nothing")
      Return
    End If

    Field("FilterValue", Function() Tag.FilterValue)
    Field("ProcCode", Function() Tag.ProcCode)
    Field("ItemNumber", Function() Tag.ItemNumber)
    Field("ItemAlphaCodeValue", Function() Tag.ItemAlphaCodeValue)
    Field("ItemNumericValue", Function() Tag.ItemNumericValue)
    Field("ProcCodeCheck", Function() Tag.ProcCodeCheck)
    Field("MfrCode", Function() Tag.MfrCode)
    Field("PlantCode", Function() Tag.PlantCode)
    Field("StationId", Function() Tag.StationId)
    Field("ShiftDate", Function() Tag.ShiftDate)
    Field("Shift", Function() Tag.Shift)
    Field("SerialNumber", Function() Tag.SerialNumber)
    Field("UniqueId", Function() Tag.UniqueId)
    Field("ItemCode", Function() Tag.ItemCode)
    Field("GetDisplayString", Function() Tag.GetDisplayString())
    Field("GetEncodingString", Function() Tag.GetEncodingString())
    Field("IsValid", Function() Tag.IsValid())
    Field("ProcessCodesMatch", Function() Tag.ProcessCodesMatch())
    Field("GetTagHex", Function() Tag.GetTagHex())
    ' The PC and each EPC word are printed as four hex digits. The words are separated by spaces
    ' after a "|".
    Field("ProtocolControl, EPCData", Function() String.Format("{0:X4} | {1}", Tag.ProtocolControl, String.Join(" ", Tag.EPCData.Select(Function(W) W.ToString("X4")))))
    Field("GetRawURI", Function() Tag.GetRawURI())
  End Sub

End Module
