Imports System.Text.RegularExpressions
Imports RenleTro.RFID.EPCglobal.LLRP.TagData
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.Utility

Namespace MelleLio

  ''' <summary>
  ''' Base of the CabineTRACK tags: a Gen2 PC word and the EPC words, whose fields are bit ranges
  ''' of the EPC words.
  ''' </summary>
  <CLSCompliant(False)> _
  Public MustInherit Class MelleLioTag
    Inherits EPCEncoding

    Private Const UMIBit As Integer = &H400
    Private Const ToggleBit As Integer = &H100

    ''' <summary>
    ''' The smallest 12-digit item number value; smaller values are written with 11 digits.
    ''' </summary>
    Protected Const ItemNumericValueMsbCutoff As ULong = 100000000000UL

    Protected mProtocolControl As UShort
    Private mNumBits As Integer
    Private mEPCData() As UShort

#Region "Constructors"
    Protected Sub New()
    End Sub

    ''' <summary>
    ''' A tag of NumBits zero bits whose PC carries the AFI.
    ''' </summary>
    Protected Sub New(NumBits As Integer, AFI As Byte)
      Initialize(NumBits, CreateGen2PC(0, False, AFI), New UShort(NumBits \ 16 - 1) {})
    End Sub

    Protected Sub Initialize(NumBits As Integer, Gen2PC As UShort, EPCData() As UShort)
      mNumBits = NumBits
      mProtocolControl = Gen2PC
      mEPCData = EPCData
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property ProtocolControl() As UShort
      Get
        Return mProtocolControl
      End Get
    End Property

    ''' <summary>
    ''' A copy of the EPC words.
    ''' </summary>
    Public ReadOnly Property EPCData() As UShort()
      Get
        Return CType(mEPCData.Clone(), UShort())
      End Get
    End Property

    Public Function GetAFI() As Byte
      Return GetAFIFromGen2PC(mProtocolControl)
    End Function

    Public MustOverride Function GetEncodingString() As String
    Protected MustOverride ReadOnly Property _EncodingScheme() As String
    Protected MustOverride ReadOnly Property _UriTagType() As String
#End Region

#Region "Gen2 PC"
    ' PC bits (see EPCEncoding): length 15-11, UMI 10, XI 9, toggle 8, attribute bits or AFI 7-0.

    ''' <summary>
    ''' The toggle bit: 0 for an EPCglobal tag, 1 when bits 7-0 hold an ISO AFI.
    ''' </summary>
    Public Shared Function GetSchemeFromGen2PC(Gen2PC As UShort) As Byte
      Return CByte((Gen2PC And ToggleBit) >> 8)
    End Function

    Public Shared Function GetAFIFromGen2PC(Gen2PC As UShort) As Byte
      Return CByte(Gen2PC And &HFF)
    End Function

    ''' <summary>
    ''' A PC for a 6-word (96-bit) EPC with the scheme as toggle bit, UMI and the AFI byte.
    ''' </summary>
    Public Shared Function CreateGen2PC(Scheme As Byte, UMI As Boolean, AFI As Byte) As UShort
      Return CUShort((MemoryMap.EpcWordCount << Gen2PCLengthShift) Or If(UMI, UMIBit, 0) Or
          If(Scheme <> 0, ToggleBit, 0) Or AFI)
    End Function
#End Region

#Region "Bit Ranges"
    ' A range is Length bits of the EPC data from bit Start. Bit 0 is the most significant bit of
    ' EPC word 0 and bit NumBits - 1 the least significant bit of the last word, the order in which
    ' the tag sends them; the range is read as an unsigned number, its first bit most significant.
    ' A range outside the EPC data, a value that does not fit its range and a value outside Min to
    ' Max throw EPCFieldInvalidException.

    Protected Function GetUInt64BitRange(Name As String, Start As Integer, Length As Integer) As ULong
      CheckBitRange(Name, Start, Length)
      Dim Value As ULong = 0
      For Bit As Integer = Start To Start + Length - 1
        Value = (Value << 1) Or CULng((mEPCData(Bit \ 16) >> (15 - Bit Mod 16)) And 1)
      Next
      Return Value
    End Function

    Protected Function GetUInt64BitRange(Name As String, Start As Integer, Length As Integer,
        Min As ULong, Max As ULong) As ULong
      Dim Value As ULong = GetUInt64BitRange(Name, Start, Length)
      CheckMinMax(Name, Value, Min, Max)
      Return Value
    End Function

    Protected Function GetStringBitRange(Name As String, Start As Integer, Length As Integer,
        Decode As Func(Of ULong, String)) As String
      Return Decode(GetUInt64BitRange(Name, Start, Length))
    End Function

    Protected Function GetDateBitRange(Name As String, Start As Integer, Length As Integer,
        Decode As Func(Of ULong, DateTime)) As DateTime
      Return Decode(GetUInt64BitRange(Name, Start, Length))
    End Function

    Protected Function IsUInt64BitRangeValid(Name As String, Start As Integer, Length As Integer,
        Min As ULong, Max As ULong) As Boolean
      Try
        GetUInt64BitRange(Name, Start, Length, Min, Max)
        Return True
      Catch ex As EPCFieldInvalidException
        Return False
      End Try
    End Function

    Protected Sub SetBitRange(Name As String, Start As Integer, Length As Integer,
        Min As ULong, Max As ULong, Value As ULong)
      CheckMinMax(Name, Value, Min, Max)
      WriteBitRange(Name, Start, Length, Value)
    End Sub

    Protected Sub SetBitRange(Name As String, Start As Integer, Length As Integer,
        Encode As Func(Of String, ULong), Value As String)
      WriteBitRange(Name, Start, Length, Encode(Value))
    End Sub

    Protected Sub SetDateBitRange(Name As String, Start As Integer, Length As Integer,
        Encode As Func(Of DateTime, ULong), Value As DateTime)
      WriteBitRange(Name, Start, Length, Encode(Value))
    End Sub

    Private Sub WriteBitRange(Name As String, Start As Integer, Length As Integer, Value As ULong)
      CheckBitRange(Name, Start, Length)
      If (Length < 64) AndAlso ((Value >> Length) <> 0) Then
        Throw New EPCFieldInvalidException(_EncodingScheme, Name, Value,
            String.Format("value does not fit in {0} bits", Length))
      End If

      For Bit As Integer = Start + Length - 1 To Start Step -1
        Dim Mask As UShort = CUShort(1 << (15 - Bit Mod 16))
        mEPCData(Bit \ 16) = CUShort(If((Value And 1UL) = 1UL, mEPCData(Bit \ 16) Or Mask, mEPCData(Bit \ 16) And Not Mask))
        Value >>= 1
      Next
    End Sub

    Private Sub CheckBitRange(Name As String, Start As Integer, Length As Integer)
      If (Start < 0) OrElse (Length < 0) OrElse (Length > 64) OrElse (Start + Length > mNumBits) Then
        Throw New EPCFieldInvalidException(_EncodingScheme, Name,
            String.Format("{0} bits from bit {1}", Length, Start),
            String.Format("range is outside the {0}-bit EPC data", mNumBits))
      End If
    End Sub

    Private Sub CheckMinMax(Name As String, Value As ULong, Min As ULong, Max As ULong)
      If (Value < Min) OrElse (Value > Max) Then
        Throw New EPCFieldInvalidException(_EncodingScheme, Name, Value, Min, Max)
      End If
    End Sub
#End Region

#Region "Comparison"
    Public Function CompareTo(other As MelleLioTag) As Integer
      Return CompareTo(Me, other)
    End Function

    ''' <summary>
    ''' Orders by the PC, then the EPC words in turn; Nothing comes first.
    ''' </summary>
    Public Shared Function CompareTo(v1 As MelleLioTag, v2 As MelleLioTag) As Integer
      If v1 Is v2 Then Return 0
      If v1 Is Nothing Then Return -1
      If v2 Is Nothing Then Return 1

      Dim RetVal As Integer = v1.mProtocolControl.CompareTo(v2.mProtocolControl)
      For I As Integer = 0 To Math.Min(v1.mEPCData.Length, v2.mEPCData.Length) - 1
        If RetVal <> 0 Then Exit For
        RetVal = v1.mEPCData(I).CompareTo(v2.mEPCData(I))
      Next
      Return If(RetVal <> 0, RetVal, v1.mEPCData.Length.CompareTo(v2.mEPCData.Length))
    End Function
#End Region

#Region "Conversions"
    ''' <summary>
    ''' Hex as "PPPP EEEE…" (the PC word, then the EPC words) or the same without spaces.
    ''' </summary>
    Public Shared Function TryConvertTagHexToEPCEncoding(TagHex As String, ByRef Encoding As EPCEncoding) As Boolean
      Encoding = Nothing
      Dim Hex As String = Regex.Replace(TagHex, "\s", "")
      If Not Regex.IsMatch(Hex, "^([0-9A-Fa-f]{4}){2,32}$") Then Return False

      Dim Words() As UShort = HexToWords(Hex)
      Return TryCreate(Words(0), Words.Skip(1).ToArray(), Encoding)
    End Function

    ''' <summary>
    ''' The EPC Tag Data Standard raw URI: urn:epc:raw:Bits.xHex, or urn:epc:raw:Bits.xAFI.xHex
    ''' for a PC with the toggle bit set. The URI carries no UMI, XI or attribute bits: they read as
    ''' 0.
    ''' </summary>
    Public Shared Function TryConvertRawURIToEPCEncoding(RawURI As String, ByRef Encoding As EPCEncoding) As Boolean
      Encoding = Nothing
      Dim M As Match = Regex.Match(RawURI, "^urn:epc:raw:([0-9]{1,3})(\.x[0-9A-F]{2})?\.x((?:[0-9A-F]{4}){1,31})$",
          RegexOptions.IgnoreCase)
      If (Not M.Success) OrElse (CInt(M.Groups(1).Value) <> M.Groups(3).Length * 4) Then Return False

      Dim Words() As UShort = HexToWords(M.Groups(3).Value)
      Dim Gen2PC As Integer = Words.Length << Gen2PCLengthShift
      If M.Groups(2).Success Then Gen2PC = Gen2PC Or ToggleBit Or Convert.ToInt32(M.Groups(2).Value.Substring(2), 16)
      Return TryCreate(CUShort(Gen2PC), Words, Encoding)
    End Function

    ''' <summary>
    ''' "PPPP EEEE…", the form TryConvertTagHexToEPCEncoding reads.
    ''' </summary>
    Public Function GetTagHex() As String
      Return String.Concat(mProtocolControl.ToString("X4"), " ", ArrayEx.AsString(mEPCData, "X4", ""))
    End Function

    ''' <summary>
    ''' The raw URI, with the AFI when the PC's toggle bit is set.
    ''' </summary>
    Public Overrides Function GetRawURI() As String
      Dim Hex As String = ArrayEx.AsString(mEPCData, "X4", "")
      If GetSchemeFromGen2PC(mProtocolControl) = 0 Then
        Return String.Format("urn:epc:raw:{0}.x{1}", Hex.Length * 4, Hex)
      End If
      Return String.Format("urn:epc:raw:{0}.x{1:X2}.x{2}", Hex.Length * 4, GetAFI(), Hex)
    End Function

    Private Shared Function HexToWords(Hex As String) As UShort()
      Return Enumerable.Range(0, Hex.Length \ 4).Select(Function(I) Convert.ToUInt16(Hex.Substring(I * 4, 4), 16)).ToArray()
    End Function

    ''' <summary>
    ''' The PC says which tag it is: a PC that CALVENEX96 accepts, with as many EPC words as its
    ''' length bits give, makes a CALVENEX96.
    ''' </summary>
    Private Shared Function TryCreate(Gen2PC As UShort, EPCData() As UShort, ByRef Encoding As EPCEncoding) As Boolean
      If (Not CALVENEX96.IsValidGen2PC(Gen2PC)) OrElse (EPCData.Length <> Gen2PC >> Gen2PCLengthShift) Then
        Return False
      End If

      Encoding = New CALVENEX96(Gen2PC, EPCData)
      Return True
    End Function
#End Region

  End Class

End Namespace
