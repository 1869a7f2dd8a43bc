Imports RenleTro.CabineTRACK.CALVENEX
Imports RenleTro.CabineTRACK.CALVENEX.CALVENEX96
Imports RenleTro.RFID.EPCglobal.TDS
Imports Xunit

Public Class CALVENEX96Tests

  ' PC 3000 (6 EPC words, filter 0); ProcCode 1 in bits 0-1, 5 in bits 32-35, 18 in bits 68-75,
  ' ProcCodeCheck 1 in bits 88-91.
  Private Const TagHex As String = "3000 400000005000000001200010"

  Private Shared Function Hex(Text As String) As CALVENEX96
    Return TryConvertTagHexToCALVENEX96(Text)
  End Function

  ' Reaches the shift date rules, which CALVENEX96 keeps protected.
  Private NotInheritable Class Probe
    Inherits CALVENEX96
    Shared Function Encode(D As DateTime) As UShort
      Return EncodeShiftDate(D)
    End Function
    Shared Function Decode(V As UShort) As DateTime
      Return DecodeShiftDate(V)
    End Function
  End Class

  <Fact>
  Public Sub Job1_BuildParseAndReadFields()
    ' The fields from MfrCode on lie past bit 95, so no tag can be built from its fields or URI.
    Dim ex = Assert.Throws(Of EPCFieldInvalidException)(Function() New CALVENEX96(FilterValues.SingleItem,
        ProcessCodes.Stained, "W000005", 2, 5, 3, #3/15/2010#, 2, 100))
    Assert.Contains("MfrCode", ex.Message)
    Dim Tag As CALVENEX96 = Nothing
    Assert.False(TryParseTagEncodingURI("urn:mellelio:tag:calvenex-96:0.1.X12345678901.1.2.5.3.2010-03-15.2.100", Tag))
    ' The short form is read as the full one, so it fails at the same field.
    Assert.Contains("ItemNumber", Assert.Throws(Of EPCFieldInvalidException)(
        Function() ParseTagEncodingURI("calvenex-96:0.1.X12345678901.1.2.5.3.2010-03-15.2.100")).Message)

    Tag = Hex(TagHex)
    Assert.Equal(ProcessCodes.Stained, Tag.ProcCode)
    Assert.Equal("W00000000005", Tag.ItemNumber)
    Assert.Equal(18UL, Tag.ItemNumericValue)
    Assert.True(Tag.ProcessCodesMatch())
    Assert.False(Tag.IsValid())
    Assert.Throws(Of EPCFieldInvalidException)(Function() Tag.GetDisplayString())
  End Sub

  <Fact>
  Public Sub Job2_ConvertFromHexWordsAndRawUriAndBack()
    Dim Tag As CALVENEX96 = Hex(TagHex)
    Assert.Equal(TagHex, Tag.GetTagHex())
    Assert.Equal(TagHex, Hex(TagHex.Replace(" ", "")).GetTagHex())
    Assert.Equal(TagHex, TryConvertTagDataToCALVENEX96(Tag.ProtocolControl, Tag.EPCData).GetTagHex())
    Assert.Equal("urn:epc:raw:96.x400000005000000001200010", Tag.GetRawURI())
    Assert.Equal(TagHex, TryConvertRawURItoCALVENEX96(Tag.GetRawURI()).GetTagHex())
    ' Six words cannot hold the CRC, the PC and six EPC words of the memory map.
    Assert.Null(TryConvertTagDataToCALVENEX96(New UShort() {0, &H3000US, 0, 0, 0, 0}))
    ' With the toggle bit 0 the raw URI carries no AFI, so the filter value does not come back.
    Assert.Equal(FilterValues.SingleItem, TryConvertRawURItoCALVENEX96(Hex("3002" & TagHex.Substring(4)).GetRawURI()).FilterValue)
  End Sub

  <Fact>
  Public Sub Job3_ValidatorsAndConversions()
    Assert.True(IsValidItemNumber("X12345678901"))
    Assert.True(IsValidStationId(31))
    Assert.False(IsValidPlantCode(32))
    Assert.True(IsValidGen2PC(&H3002US))
    Assert.Equal(&H3002US, FilterValueToGen2PC(FilterValues.Pallet))
    Assert.Equal(FilterValues.Pallet, Gen2PCToFilterValue(&H3002US))
    Assert.Equal(FilterValues._Reserved_3, AFIToFilterValue(&HB))
    Assert.Equal(CByte(7), FilterValueToAFI(FilterValues._Reserved_7))
    Dim Tag As CALVENEX96 = Nothing
    Assert.False(TryParseTagEncodingURI("urn:mellelio:tag:calvenex-96:9.1.X1.1.2.5.3.2010-03-15.2.100", Tag))
    Assert.Null(Tag)
  End Sub

  <Fact>
  Public Sub Job4_CompareAndOrder()
    Dim A = Hex("3000 400000005000000001200010"), B = Hex("3000 400000005000000001200011"), C = Hex("3001 000000000000000000000000")
    Dim Tags As New List(Of CALVENEX96) From {C, B, Nothing, A}
    Tags.Sort(AddressOf Compare)
    Assert.Equal(New CALVENEX96() {Nothing, A, B, C}, Tags)
    Assert.True(A.Equals(Hex(TagHex)))
    Assert.True(A.CompareTo(B) < 0)
    Assert.True(A.CompareTo(CObj("not a tag")) > 0)
  End Sub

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
    Assert.Equal(CUShort(4097), Probe.Encode(#1/1/2008#))
    Assert.Equal(#12/31/2031#, Probe.Decode(Probe.Encode(#12/31/2031#)))
    Assert.Equal(#12/31/2012#, Probe.Decode((12 << 9) Or 366))
    Assert.Throws(Of EPCFieldInvalidException)(Function() Probe.Encode(#12/31/2007#))
    Assert.Throws(Of EPCFieldInvalidException)(Function() Probe.Decode((9 << 9) Or 366))
    Assert.Throws(Of EPCFieldInvalidException)(Function() Probe.Decode((7 << 9) Or 1))
  End Sub

  <Fact>
  Public Sub BitRangeChecks()
    Dim Tag As CALVENEX96 = Hex(TagHex)
    Tag.ProcCodes = ProcessCodes.Glazed
    Tag.FilterValue = FilterValues.Pallet
    Assert.Equal("3002 C00000005000000001200030", Tag.GetTagHex())
    Assert.Contains("does not fit in 2 bits", Assert.Throws(Of EPCFieldInvalidException)(Sub() Tag.ProcCodes = ProcessCodes.InsertPanel).Message)
    Assert.Contains("outside 1 to 255", Assert.Throws(Of EPCFieldInvalidException)(Sub() Tag.MfrCode = 0).Message)
    Assert.Contains("outside the 96-bit", Assert.Throws(Of EPCFieldInvalidException)(Sub() Tag.MfrCode = 2).Message)
    Assert.Contains("outside 0 to 3", Assert.Throws(Of EPCFieldInvalidException)(Function() Hex("3000 000000000000500000000000").ItemAlphaCodeValue).Message)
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
