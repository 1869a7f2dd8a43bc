Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.CALVENEX.CALVENEX96
Imports RenleTro.RFID.EPCglobal.TDS
Imports Xunit

Public Class CALVENEX96Tests

  ' PC 3001 (6 EPC words, filter 1): Finished.X12345678901.Finished, then MfrCode 12, plant 5,
  ' station 3, 2012-02-29, shift 2, serial 100.
  Private Const TagHex As String = "3001 4816FEE0E1AA0C28D83C8064"
  Private Const TagUri As String = "urn:mellelio:tag:calvenex-96:1.2.X12345678901.2.12.5.3.2012-02-29.2.100"

  ''' <summary>
  ''' Returns Nothing for input it cannot convert, as the last theory checks.
  ''' </summary>
  Private Shared Function Hex(Text As String) As CALVENEX96
    Return TryConvertTagHexToCALVENEX96(Text)
  End Function

  ' Reaches the shift date rules, which CALVENEX96 keeps protected.
  Private NotInheritable Class Probe
    Inherits CALVENEX96
    ''' <summary>
    ''' Probe only exposes the protected shared encoders to the tests and is never instantiated.
    ''' </summary>
    Shared Function Encode(D As DateTime) As UShort
      Return EncodeShiftDate(D)
    End Function
    Shared Function Decode(V As UShort) As DateTime
      Return DecodeShiftDate(V)
    End Function
  End Class

  <Fact>
  Public Sub BuildParseAndReadFields()
    ' The constructor takes, in order: filter, process code, item number, MfrCode, plant, station,
    ' shift date, shift and serial.
    Dim Built As New CALVENEX96(FilterValues.Grouping, ProcessCodes.Finished, "X12345678901", 12, 5, 3, #2/29/2012#, 2, 100)
    Assert.Equal(TagHex, Built.GetTagHex())
    Assert.Equal(TagHex, ParseTagEncodingURI(TagUri).GetTagHex())
    Assert.Equal(TagHex, ParseTagEncodingURI(TagUri.Substring("urn:mellelio:tag:".Length)).GetTagHex())

    Dim Tag As CALVENEX96 = Hex(TagHex)
    ' Thirteen properties are compared in one array. The item number splits into an alpha code
    ' value of 1 and the numeric value 12345678901, and ProcCodeCheck repeats the process code.
    Assert.Equal(New Object() {FilterValues.Grouping, ProcessCodes.Finished, "X12345678901", 1, 12345678901UL, ProcessCodes.Finished,
                               CByte(12), CByte(5), CByte(3), #2/29/2012#, CByte(2), CUShort(100), &HC28D83C8064UL},
                 New Object() {Tag.FilterValue, Tag.ProcCode, Tag.ItemNumber, Tag.ItemAlphaCodeValue, Tag.ItemNumericValue, Tag.ProcCodeCheck,
                               Tag.MfrCode, Tag.PlantCode, Tag.StationId, Tag.ShiftDate, Tag.Shift, Tag.SerialNumber, Tag.UniqueId})
    Assert.Equal("Finished.X12345678901.Finished.12.5.3.2012-02-29.2.100", Tag.GetDisplayString())
    Assert.Equal("AFI: Grouping.Finished.X12345678901.Finished  GID: 12.5.3.2012-02-29.2.100", Tag.GetEncodingString())
    Assert.Equal("05X12345678901", Tag.ItemCode)
    Assert.True(Tag.IsValid())

    ' Out-of-range fields are refused: plant 32 by the URI pattern, serial 0 by its setter.
    Assert.False(TryParseTagEncodingURI(TagUri.Replace(".12.5.3.", ".12.32.3."), Tag))
    Assert.Contains("SerialNumber", Assert.Throws(Of EPCFieldInvalidException)(Function() New CALVENEX96(FilterValues.Grouping,
        ProcessCodes.Finished, "X12345678901", 12, 5, 3, #2/29/2012#, 2, 0)).Message)
  End Sub

  <Fact>
  Public Sub ConvertFromHexWordsAndRawUriAndBack()
    Dim Tag As CALVENEX96 = Hex(TagHex)
    Assert.Equal(TagHex, Tag.GetTagHex())
    ' Spaces in the hex text are optional.
    Assert.Equal(TagHex, Hex(TagHex.Replace(" ", "")).GetTagHex())
    Assert.Equal(TagHex, TryConvertTagDataToCALVENEX96(Tag.ProtocolControl, Tag.EPCData).GetTagHex())
    Assert.Equal("urn:epc:raw:96.x4816FEE0E1AA0C28D83C8064", Tag.GetRawURI())
    ' With the toggle bit 0 the raw URI carries no AFI, so the filter value reads 0.
    Assert.Equal("3000" & TagHex.Substring(4), TryConvertRawURItoCALVENEX96(Tag.GetRawURI()).GetTagHex())
    ' Six words cannot hold the CRC, the PC and six EPC words of the memory map.
    Assert.Null(TryConvertTagDataToCALVENEX96(New UShort() {0, &H3000US, 0, 0, 0, 0}))
    ' The word order is CRC (0 here), PC, then the six EPC words. Seven words are enough, while
    ' the six-word array above returns Nothing.
    Assert.Equal(TagHex, TryConvertTagDataToCALVENEX96({0US, Tag.ProtocolControl}.Concat(Tag.EPCData).ToArray()).GetTagHex())
  End Sub

  <Fact>
  Public Sub ValidatorsAndConversions()
    Assert.True(IsValidItemNumber("X12345678901"))
    Assert.True(IsValidStationId(31))
    Assert.False(IsValidPlantCode(32))
    Assert.True(IsValidGen2PC(&H3002US))
    ' The Pallet filter value and PC &H3002 convert both ways.
    Assert.Equal(&H3002US, FilterValueToGen2PC(FilterValues.Pallet))
    Assert.Equal(FilterValues.Pallet, Gen2PCToFilterValue(&H3002US))
    Assert.Equal(FilterValues._Reserved_3, AFIToFilterValue(&HB))
    Assert.Equal(CByte(7), FilterValueToAFI(FilterValues._Reserved_7))
    Dim Tag As CALVENEX96 = Nothing
    ' Fields such as filter 9 and item X1 fail to parse, and the ByRef tag is left Nothing.
    Assert.False(TryParseTagEncodingURI("urn:mellelio:tag:calvenex-96:9.1.X1.1.2.5.3.2010-03-15.2.100", Tag))
    Assert.Null(Tag)
  End Sub

  <Fact>
  Public Sub CompareAndOrder()
    ' A and B differ only in the last hex digit, while C has a different PC.
    Dim A = Hex("3000 400000005000000001200010"), B = Hex("3000 400000005000000001200011"), C = Hex("3001 000000000000000000000000")
    Dim Tags As New List(Of CALVENEX96) From {C, B, Nothing, A}
    ' Compare places Nothing first, then orders A before B before C.
    Tags.Sort(AddressOf Compare)
    Assert.Equal(New CALVENEX96() {Nothing, A, B, C}, Tags)
    Assert.True(A.Equals(Hex("3000400000005000000001200010")))
    Assert.True(A.CompareTo(B) < 0)
    ' Comparing with an object that is not a tag gives a positive result, so a tag sorts after it.
    Assert.True(A.CompareTo(CObj("not a tag")) > 0)
  End Sub

  ''' <summary>
  ''' A1234567 differs from the W1234567 accepted in the label printer tests only in its letter.
  ''' Items with 5 or 13 digits, a letter among the digits, or Nothing are refused.
  ''' </summary>
  <Theory>
  <InlineData("P999999999999", True)>
  <InlineData("X12345", False)>
  <InlineData("X1234567890123", False)>
  <InlineData("A1234567", False)>
  <InlineData("W1034567", False)>
  <InlineData("X12a4567", False)>
  <InlineData(Nothing, False)>
  Public Sub ItemNumberRules(Item As String, Valid As Boolean)
    ' W1034567: a 0 as second digit is rewritten to "W1…", which the numeric encoder refuses.
    Assert.Equal(Valid, IsValidItemNumber(Item))
  End Sub

  <Fact>
  Public Sub ShiftDateRules()
    ' Years from 2008 go in the bits above 9 and the day of the year in the low 9 bits. For 1 Jan
    ' 2008 that is (8 << 9) Or 1 = 4097.
    Assert.Equal(CUShort(4097), Probe.Encode(#1/1/2008#))
    Assert.Equal(#12/31/2031#, Probe.Decode(Probe.Encode(#12/31/2031#)))
    ' Day 366 of 2012, a leap year, decodes as 31 December.
    Assert.Equal(#12/31/2012#, Probe.Decode((12 << 9) Or 366))
    Assert.Throws(Of EPCFieldInvalidException)(Function() Probe.Encode(#12/31/2007#))
    ' 2009 has no day 366, and the year 2007 in the next line is before the 2008 start, so both
    ' throw.
    Assert.Throws(Of EPCFieldInvalidException)(Function() Probe.Decode((9 << 9) Or 366))
    Assert.Throws(Of EPCFieldInvalidException)(Function() Probe.Decode((7 << 9) Or 1))
  End Sub

  <Fact>
  Public Sub BitRangeChecks()
    Dim Tag As CALVENEX96 = Hex(TagHex)
    ' Changing the process code and the filter value changes both the PC and the EPC words of the
    ' hex.
    Tag.ProcCodes = ProcessCodes.InsertPanel
    Tag.FilterValue = FilterValues.Pallet
    Assert.Equal("3002 E816FEE0E1AF0C28D83C8064", Tag.GetTagHex())
    ' MfrCode accepts 1 to 255, so setting it to 0 throws with that range in its message.
    Assert.Contains("outside 1 to 255", Assert.Throws(Of EPCFieldInvalidException)(Sub() Tag.MfrCode = 0).Message)
    ' A tag read with zeros where the unique fields need 1 and up, or an item number above
    ' 999999999999, is not valid and its getters throw.
    Tag = Hex("3000 400000005000000001200010")
    ' Tag A from CompareAndOrder has zeros in the unique fields.
    Assert.False(Tag.IsValid())
    Assert.Contains("MfrCode", Assert.Throws(Of EPCFieldInvalidException)(Function() Tag.GetDisplayString()).Message)
    ' This tag's item number decodes above 999999999999, so the ItemNumber getter throws.
    Tag = Hex("3001 4FFFFFFFFFFA0C28D83C8064")
    Assert.False(Tag.IsValid())
    Assert.Contains("out of range", Assert.Throws(Of EPCFieldInvalidException)(Function() Tag.ItemNumber).Message)
  End Sub

  <Theory>
  <InlineData("3102 400000005000000001200010")>
  <InlineData("3000 40000000500000000120")>
  <InlineData("3800 4000000050000000012000100000")>
  <InlineData("3000 40000000500000000120001G")>
  <InlineData("urn:epc:raw:96.x02.x400000005000000001200010")>
  <InlineData("urn:epc:raw:64.x400000005000000001200010")>
  Public Sub OtherTagsAndMalformedInputGiveNothing(Input As String)
    ' A set toggle bit, fewer or more than 6 EPC words, a non-hex digit, the AFI form, a wrong
    ' bit count.
    Assert.Null(If(Input.StartsWith("urn"), TryConvertRawURItoCALVENEX96(Input), Hex(Input)))
  End Sub

End Class
