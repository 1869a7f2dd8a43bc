' Represents a 96-bit warehouse bay RFID tag and converts it between field values, raw Gen2 PC
' plus EPC words, hex strings and a dotted tag URI. Each field is a bit range in the base tag's
' data. Properties read and write those ranges through the base class's numeric-series helpers,
' and Warehouse and Aisle go through shared encode and decode functions that store ASCII codes.
' The Try-conversion factories check array lengths or empty strings, defer to base-class parsers
' and cast the result. ParseTagEncodingURI builds a tag through the public constructor, so every
' field passes the same setter checks as direct construction.
Imports System.Text
Imports System.Text.RegularExpressions
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.Utility

''' <summary>
''' Field layout by offset and mask: Warehouse 0 (8 bits), Aisle 8 (16), Bay 24 (7), Shelf 31 (7),
''' Slot 38 (10), AntennaConfig 48 (16), Header 64 (8), SubHeader 72 (8), Reserved 80 (16). Each
''' range starts where the previous one ends, filling exactly 96 bits. The public unsigned members
''' are why the class is marked not CLS-compliant.
''' </summary>
<CLSCompliant(False)> _
Public Class CALVENEXBayTag
    Inherits MelleLio.MelleLioTag
    Implements IComparable(Of CALVENEXBayTag)
    Implements IEquatable(Of CALVENEXBayTag)

    ''' <summary>
    ''' IsValidGen2PC tests incoming PC words against this constant's bit pattern.
    ''' </summary>
    Public Const DefaultPC As UInt16 = &H3107

    ''' <summary>
    ''' Six 16-bit EPC words; the array overloads derive their expected lengths from this.
    ''' </summary>
    Public Const NumBits As Integer = 96

    Public Const EncodingScheme As String = "CALVENEX-BayTag"
    Public Const UriTagType As String = "calvenex-baytag"
    ''' <summary>
    ''' Used unescaped inside the regex patterns; it holds only letters, colons and a hyphen, which
    ''' match literally there.
    ''' </summary>
    Public Const UriRegexPatternPrefix As String = "urn:mellelio:tag:" & UriTagType & ":"

    ''' <summary>
    ''' Groups matching a literal 1 and 2, so the URI forms accept only this header and subheader.
    ''' </summary>
    Private Const HeaderRegexPattern As String = "(1)"
    Private Const SubHeaderRegexPattern As String = "(2)"
    Private Const WarehouseRegexPattern As String = "[0-9A-Z]{1}"
    Private Const AisleRegexPattern As String = "[0-9A-Z]{2}"
    ''' <summary>
    ''' Digit counts line up with GetEncodingString's padding and the maxima: Bay and Shelf pad to
    ''' two digits and reach at most 127, Slot pads to three and reaches 1023, AntennaConfig pads to
    ''' three and reaches 65535.
    ''' </summary>
    Private Const BayRegexPattern As String = "[0-9]{2,3}"
    Private Const ShelfRegexPattern As String = "[0-9]{2,3}"
    Private Const SlotRegexPattern As String = "[0-9]{3,4}"
    Private Const AntennaConfigRegexPattern As String = "[0-9]{3,5}"

    ''' <summary>
    ''' Eight dot-separated fields with the dots escaped; the anchors in the full patterns reject
    ''' extra fields.
    ''' </summary>
    Public Const UriRegexPatternTagBody As String _
        = HeaderRegexPattern & "\." _
        & SubHeaderRegexPattern & "\." _
        & WarehouseRegexPattern & "\." _
        & AisleRegexPattern & "\." _
        & BayRegexPattern & "\." _
        & ShelfRegexPattern & "\." _
        & SlotRegexPattern & "\." _
        & AntennaConfigRegexPattern
    ''' <summary>
    ''' Only the prefix is case-insensitive. The body is case-sensitive, so
    ''' "urn:MELLELIO:TAG:CALVENEX-BAYTAG:1.2.W.A1.05.03.012.001" is accepted but a lowercase
    ''' warehouse "w" is not.
    ''' </summary>
    Public Const UriRegexPatternTag As String = "^(?i)" & UriRegexPatternPrefix & "(?-i)" & UriRegexPatternTagBody & "$"
    ''' <summary>
    ''' Short form without the urn prefix; ParseTagEncodingURI prepends the prefix before applying
    ''' the full pattern.
    ''' </summary>
    Public Const UriRegexPatternTagShort As String = "^(?i)" & UriTagType & ":(?-i)" & UriRegexPatternTagBody & "$"

    ''' <summary>
    ''' Header and SubHeader each allow a single value, so min and max coincide; IsValid checks the
    ''' stored bits against them, and the public constructor passes the minimums to the base.
    ''' </summary>
    Public Const MinHeaderValue As Byte = &H1
    Public Const MaxHeaderValue As Byte = &H1
    Public Const MinSubHeaderValue As Byte = &H2
    Public Const MaxSubHeaderValue As Byte = &H2
    Public Const MinWarehouseRefLength As Integer = 1
    Public Const MaxWarehouseRefLength As Integer = 1
    ''' <summary>
    ''' The numeric bounds for Warehouse and Aisle span the full 8- and 16-bit widths; the allowed
    ''' characters are enforced by the regex checks in the encode and decode functions.
    ''' </summary>
    Public Const MinWarehouseNumericValue As Byte = &H0
    Public Const MaxWarehouseNumericValue As Byte = &HFF
    Public Const MinAisleRefLength As Integer = 2
    Public Const MaxAisleRefLength As Integer = 2
    Public Const MinAisleNumericValue As UInt16 = &H0
    Public Const MaxAisleNumericValue As UInt16 = &HFFFF
    Public Const MinBay As Byte = &H0
    Public Const MaxBay As Byte = 127 'Capped due to emd-encoding using a 7-bit vs 8-bit encoding scheme
    Public Const MinShelf As Byte = &H0
    Public Const MaxShelf As Byte = 127 'Capped due to emd-encoding using a 7-bit vs 8-bit encoding scheme
    ''' <summary>
    ''' &amp;H3FF is 1023, the largest value the 10-bit slot field can hold.
    ''' </summary>
    Public Const MinSlot As UInt16 = &H0
    Public Const MaxSlot As UInt16 = &H3FF
    Public Const MinAntennaConfig As UInt16 = &H0
    Public Const MaxAntennaConfig As UInt16 = &HFFFF

    ''' <summary>
    ''' The bit length, the fixed header and subheader and the PC value EncodedBits go to the base
    ''' first, so the data exists before the setters write into it. Each setter then encodes and
    ''' bounds its value, so a bad argument throws before construction completes.
    ''' </summary>
    Public Sub New(Warehouse As String, Aisle As String, Bay As Byte, Shelf As Byte, Slot As UInt16, AntennaConfig As UInt16)

        MyBase.New(NumBits, MinHeaderValue, MinSubHeaderValue, EncodedBits)

        Me.Warehouse = Warehouse
        Me.Aisle = Aisle
        Me.Bay = Bay
        Me.Shelf = Shelf
        Me.Slot = Slot
        Me.AntennaConfig = AntennaConfig

    End Sub

    ''' <summary>
    ''' The PC decoded from Gen2PC must equal EncodedBits. Otherwise ArgumentException naming the
    ''' Gen2PC parameter is thrown and Init is never reached.
    ''' </summary>
    Protected Friend Sub New(Gen2PC As UInt16, EPCData As UInt16())

        Dim PC As Byte = GetPC(Gen2PC)
        If Not (PC = EncodedBits) Then
            Throw New ArgumentException( _
                String.Format("TagTypes Gen2 PC Value ({0:X4}) decodes to a PC value ({1}) that does not match the TagType PC value", Gen2PC, PC), _
                "Gen2PC")
        Else
            Me.Init(EncodedBits, Gen2PC, EPCData)
        End If

    End Sub

    ''' <summary>
    ''' Holds the ASCII code of a single character; the getter throws if the stored byte does not
    ''' decode to an allowed character.
    ''' </summary>
    Public Property Warehouse As String
        Get
            Return Me.GetNumericSeriesReference("Warehouse", 0, &HFF, AddressOf DecodeWarehouse)
        End Get
        Set(value As String)
            Me.SetNumericSeriesReference("Warehouse", 0, &HFF, AddressOf EncodeWarehouse, value)
        End Set
    End Property

    ''' <summary>
    ''' Holds two ASCII characters as one 16-bit value, decoded and checked on every read.
    ''' </summary>
    Public Property Aisle As String
        Get
            Return Me.GetNumericSeriesReference("Aisle", 8, &HFFFF, AddressOf DecodeAisle)
        End Get
        Set(value As String)
            Me.SetNumericSeriesReference("Aisle", 8, &HFFFF, AddressOf EncodeAisle, value)
        End Set
    End Property

    ''' <summary>
    ''' Masked to 7 bits at offset 24, with MinBay and MaxBay passed to the base helpers as bounds.
    ''' </summary>
    Public Property Bay As Byte
        Get
            Return Me.GetNumericSeriesValue("Bay", 24, &H7F, MinBay, MaxBay)
        End Get
        Set(value As Byte)
            Me.SetNumericSeriesValue("Bay", 24, &H7F, MinBay, MaxBay, value)
        End Set
    End Property

    ''' <summary>
    ''' Concatenates without separators, padding Bay to three digits: warehouse "W", aisle "A1" and
    ''' bay 5 give "WA1005". It throws whenever the Warehouse or Aisle getter does.
    ''' </summary>
    Public ReadOnly Property SectionId As String
        Get
            Return Me.Warehouse & Me.Aisle & Me.Bay.ToString("000")
        End Get
    End Property

    Public Property Shelf As Byte
        Get
            Return Me.GetNumericSeriesValue("Shelf", 31, &H7F, MinShelf, MaxShelf)
        End Get
        Set(value As Byte)
            Me.SetNumericSeriesValue("Shelf", 31, &H7F, MinShelf, MaxShelf, value)
        End Set
    End Property

    Public Property Slot As UInt16
        Get
            Return Me.GetNumericSeriesValue("Slot", 38, &H3FF, MinSlot, MaxSlot)
        End Get
        Set(value As UInt16)
            Me.SetNumericSeriesValue("Slot", 38, &H3FF, MinSlot, MaxSlot, value)
        End Set
    End Property

    Public Property AntennaConfig As UInt16
        Get
            Return Me.GetNumericSeriesValue("AntennaConfig", 48, &HFFFF, MinAntennaConfig, MaxAntennaConfig)
        End Get
        Set(value As UInt16)
            Me.SetNumericSeriesValue("AntennaConfig", 48, &HFFFF, MinAntennaConfig, MaxAntennaConfig, value)
        End Set
    End Property

    ''' <summary>
    ''' Produces only the dotted body, not the URI prefix. Padding widths are minimums: Bay 5, Shelf
    ''' 3, Slot 12 and AntennaConfig 1 give "1.2.W.A1.05.03.012.001", while Slot 1023 prints four
    ''' digits, which the slot pattern still accepts.
    ''' </summary>
    Public Overrides Function GetEncodingString() As String
        Return String.Format("{0}.{1}.{2}.{3}.{4:00}.{5:00}.{6:000}.{7:000}", _
                             Me.Header, Me.SubHeader, _
                             Me.Warehouse, Me.Aisle, _
                             Me.Bay, Me.Shelf, _
                             Me.Slot, Me.AntennaConfig)
    End Function

    ''' <summary>
    ''' Any argument that is not a MelleLioTag reaches the base comparison as Nothing.
    ''' </summary>
    Public Overloads Function CompareTo(obj As Object) As Integer
        Return MyBase.CompareTo(TryCast(obj, MelleLio.MelleLioTag))
    End Function

    Public Overloads Function CompareTo(other As CALVENEXBayTag) As Integer Implements IComparable(Of CALVENEXBayTag).CompareTo
        Return MyBase.CompareTo(other)
    End Function

    ''' <summary>
    ''' Equality means the base ordering reports zero, so it depends on whatever the base comparison
    ''' inspects.
    ''' </summary>
    Public Overloads Function Equals(other As CALVENEXBayTag) As Boolean Implements IEquatable(Of CALVENEXBayTag).Equals
        Return MyBase.CompareTo(other) = 0
    End Function

    Public Overloads Shared Function Compare(v1 As MelleLio.MelleLioTag, v2 As MelleLio.MelleLioTag) As Integer
        Return MelleLio.MelleLioTag.Compare(v1, v2)
    End Function

    ''' <summary>
    ''' Checks every bit range against its allowed values, stopping at the first failure because of
    ''' AndAlso. Header and SubHeader must be exactly 1 and 2, and Warehouse and Aisle must decode
    ''' to allowed ASCII characters. Bad character bytes yield False here rather than the exception
    ''' the getters throw. The Reserved bounds of 0 to &amp;HFFFF accept any 16-bit value.
    ''' </summary>
    Public Overloads Function IsValid() As Boolean
        Dim ret As Boolean = True

        ret = ret AndAlso Me.ValidateNumericSeriesValue("Header", 64, &HFF, MinHeaderValue, MaxHeaderValue)
        ret = ret AndAlso Me.ValidateNumericSeriesValue("SubHeader", 72, &HFF, MinSubHeaderValue, MaxSubHeaderValue)
        ret = ret AndAlso IsWarehouseValid(Me.GetRawNumericValue("Warehouse", 0, &HFF))
        ret = ret AndAlso IsAisleValid(Me.GetRawNumericValue("Aisle", 8, &HFFFF))
        ret = ret AndAlso Me.ValidateNumericSeriesValue("Bay", 24, &H7F, MinBay, MaxBay)
        ret = ret AndAlso Me.ValidateNumericSeriesValue("Shelf", 31, &H7F, MinShelf, MaxShelf)
        ret = ret AndAlso Me.ValidateNumericSeriesValue("Slot", 38, &H3FF, MinSlot, MaxSlot)
        ret = ret AndAlso Me.ValidateNumericSeriesValue("AntennaConfig", 48, &HFFFF, MinAntennaConfig, MaxAntennaConfig)
        ret = ret AndAlso Me.ValidateNumericSeriesValue("Reserved", 80, &HFFFF, 0, &HFFFF)

        Return ret
    End Function

    Public Shared Function TryConvertTagDataToCALVENEXBayTag(Data As UInt16()) As CALVENEXBayTag
        ' Expects seven words: the Gen2 PC followed by the six EPC words (96 \ 16 = 6). Nothing or
        ' any other length gives Nothing.
        If (Data Is Nothing) OrElse (Not (Data.Length = NumBits \ 16 + 1)) Then
            Return Nothing
        Else
            Dim Header As UInt16 = Data(0)
            Dim Data2 As UInt16() = Data.GetSubset(1, NumBits \ 16)
            Return TryConvertTagDataToCALVENEXBayTag(Header, Data2)
        End If
    End Function

    Public Shared Function TryConvertTagDataToCALVENEXBayTag(Gen2PC As UInt16, EPCData As UInt16()) As CALVENEXBayTag
        ' Needs exactly six words. The base factory picks the tag type, and TryCast yields Nothing
        ' when it builds something other than this class.
        If (EPCData Is Nothing) OrElse (Not (EPCData.Length = NumBits \ 16)) Then
            Return Nothing
        Else
            Return TryCast(TryConvertTagDataToMelleLioTag(Gen2PC, EPCData), CALVENEXBayTag)
        End If
    End Function

    ''' <summary>
    ''' Empty or Nothing input returns Nothing without calling the base parser.
    ''' </summary>
    Public Shared Function TryConvertRawURItoCALVENEXBayTag(RawURI As String) As CALVENEXBayTag
        If String.IsNullOrEmpty(RawURI) Then
            Return Nothing
        Else
            Return TryCast(TryConvertRawURItoMelleLioTag(RawURI), CALVENEXBayTag)
        End If
    End Function

    Public Shared Function TryConvertTagHexToCALVENEXBayTag(HexString As String) As CALVENEXBayTag
        If String.IsNullOrEmpty(HexString) Then
            Return Nothing
        Else
            Return TryCast(TryConvertTagHexToMelleLioTag(HexString), CALVENEXBayTag)
        End If
    End Function

    ''' <summary>
    ''' Builds the PC as four hex digits, a dot and the EPC words formatted with "X4" and no
    ''' separator. For example, PC &amp;H3107 gives "3107." followed by 24 hex digits. The EPCglobal
    ''' parser then fills the ByRef result, and any exception becomes Nothing.
    ''' </summary>
    Public Shared Function TryConvertTagDataToEPCEncoding(Gen2PC As UInt16, EPCData As UInt16()) As RFID.EPCglobal.TDS.EPCEncoding
        Try
            Dim CALVENEXBayTagS As String = Gen2PC.ToString("X4") & "." & EPCData.AsString("X4", "")
            Dim CALVENEXBayTagE As RFID.EPCglobal.TDS.EPCEncoding = Nothing
            RFID.EPCglobal.TDS.EPCEncoding.ParseHexTag(CALVENEXBayTagS, CALVENEXBayTagE)
            Return CALVENEXBayTagE
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function TryConvertTagHexToEPCEncoding(TagHex As String) As RFID.EPCglobal.TDS.EPCEncoding
        Try
            Dim CALVENEXBayTagE As RFID.EPCglobal.TDS.EPCEncoding = Nothing
            RFID.EPCglobal.TDS.EPCEncoding.ParseHexTag(TagHex, CALVENEXBayTagE)
            Return CALVENEXBayTagE
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The Boolean from ParseRawURI is not consulted; the result is whatever the parser left in the
    ''' ByRef variable, and exceptions give Nothing.
    ''' </summary>
    Public Shared Function TryConvertRawURIToEPCEncoding(RawURI As String) As RFID.EPCglobal.TDS.EPCEncoding
        Try
            Dim CALVENEXBayTagE As RFID.EPCglobal.TDS.EPCEncoding = Nothing
            Dim CALVENEXBayTagBW As Boolean = RFID.EPCglobal.TDS.EPCEncoding.ParseRawURI(RawURI, CALVENEXBayTagE)
            Return CALVENEXBayTagE
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function ParseTagEncodingURI(Uri As String) As CALVENEXBayTag
        ' Accepts the short form "calvenex-baytag:1.2...." by prepending the base class's URI
        ' prefix so the full pattern below can match. A Nothing Uri makes Regex.IsMatch throw
        ' ArgumentNullException.
        If Regex.IsMatch(Uri, UriRegexPatternTagShort) Then
            Uri = MelleLioTagUriPrefix & Uri
        End If
        If Regex.Match(Uri, UriRegexPatternTag).Success Then
            Dim Parsed1 As String = Uri
            ' Splitting "urn:mellelio:tag:calvenex-baytag:1.2.W.A1.05.03.012.001" on colons gives
            ' five parts. Index 4 is the body, which the pattern guarantees holds no colon.
            Dim Parsed2 As String = Parsed1.Split(":"c)(4)
            Dim Parsed3 As String() = Parsed2.Split("."c)
            ' The pattern fixes these at 1 and 2, so they always equal the constants the
            ' constructor uses, and they are not passed on.
            Dim Header As Byte = Parsed3(0)
            Dim SubHeader As Byte = Parsed3(1)
            Dim Warehouse As String = Parsed3(2)
            Dim Aisle As String = Parsed3(3)
            ' Implicit string conversion: a three-digit Bay or Shelf above 255 fails in this
            ' conversion, while 128 to 255 converts and is left to the setter's bounds.
            Dim Bay As Byte = Parsed3(4)
            Dim Shelf As Byte = Parsed3(5)
            Dim Slot As UInt16 = Parsed3(6)
            Dim AntennaConfig As UInt16 = Parsed3(7)
            Try
                Return New CALVENEXBayTag(Warehouse, Aisle, Bay, Shelf, Slot, AntennaConfig)
            Catch ex As Exception
                Throw ex
            End Try
        Else
            ' Input not matching the full pattern, such as a lowercase aisle, raises the exception
            ' built by CreateUriFormatException.
            Throw CreateUriFormatException(EncodingScheme, Uri)
        End If
    End Function

    ''' <summary>
    ''' Every exception from matching, conversion or construction becomes False with Tag set to
    ''' Nothing.
    ''' </summary>
    Public Shared Function TryParseTagEncodingURI(Str As String, ByRef Tag As CALVENEXBayTag) As Boolean
        Try
            Tag = ParseTagEncodingURI(Str)
            Return True
        Catch ex As Exception
            Tag = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Three checks in order, each returning False early: isBitsRepeatingPattern against DefaultPC,
    ''' the base IsValid check, then the decoded PC against EncodedBits.
    ''' </summary>
    Public Shared Function IsValidGen2PC(Gen2PC As UInt16) As Boolean
        If Not (isBitsRepeatingPattern(Gen2PC, DefaultPC)) Then Return False
        If Not (IsValid(Gen2PC)) Then Return False
        Return (GetPC(Gen2PC) = EncodedBits)
    End Function

    ''' <summary>
    ''' Hands this class's scheme name and URI type to the base class through its overridable
    ''' members.
    ''' </summary>
    Protected Overrides ReadOnly Property _EncodingScheme() As String
        Get
            Return CALVENEXBayTag.EncodingScheme
        End Get
    End Property

    Protected Overrides ReadOnly Property _UriTagType() As String
        Get
            Return CALVENEXBayTag.UriTagType
        End Get
    End Property

    ''' <summary>
    ''' Writes the low byte, reads it back as ASCII, trims whitespace and drops NUL characters, then
    ''' tests the result against the warehouse pattern. A zero byte becomes an empty string and
    ''' fails.
    ''' </summary>
    Protected Shared Function IsWarehouseValid(EncodedWarehouse As UInt64) As Boolean
        Dim ret As Boolean = True

        Dim bw As New Utility.ByteWriter()
        bw.WriteByte(EncodedWarehouse And &HFF)
        If Not (Regex.IsMatch(Text.Encoding.ASCII.GetString(bw.ToArray(), 0, bw.ToArray().Length).Trim().Replace(vbNullChar, ""), WarehouseRegexPattern)) Then ret = False

        Return ret
    End Function

    ''' <summary>
    ''' The length checks pin the input to exactly one character, so the unanchored pattern has to
    ''' match the whole string. "W" encodes to its ASCII code &amp;H57, and lowercase letters fail.
    ''' A Nothing argument fails at the Length access.
    ''' </summary>
    Protected Shared Function EncodeWarehouse(Warehouse As String) As Byte
        If Warehouse.Length < MinWarehouseRefLength Then Throw CreateFormatException(EncodingScheme, "Warehouse", Warehouse, "has too few characters")
        If Warehouse.Length > MaxWarehouseRefLength Then Throw CreateFormatException(EncodingScheme, "Warehouse", Warehouse, "has too many characters")
        If Not (Regex.IsMatch(Warehouse, WarehouseRegexPattern)) Then Throw CreateFormatException(EncodingScheme, "Warehouse", Warehouse, "does not adhere to the reference validation expression")

        Dim bytes As Byte() = Text.Encoding.ASCII.GetBytes(Warehouse)
        Return New Utility.ByteReader(bytes).ReadByte()
    End Function

    ''' <summary>
    ''' Inverse of EncodeWarehouse: &amp;H57 decodes to "W". It throws rather than returning a bad
    ''' string, so the Warehouse getter fails on data that IsValid would reject.
    ''' </summary>
    Protected Shared Function DecodeWarehouse(EncodedWarehouse As UInt64) As String
        Dim bw As New Utility.ByteWriter()
        bw.WriteByte(EncodedWarehouse And &HFF)
        Dim Warehouse As String = Text.Encoding.ASCII.GetString(bw.ToArray(), 0, bw.ToArray().Length).Trim().Replace(vbNullChar, "")
        If Not (Regex.IsMatch(Warehouse, WarehouseRegexPattern)) Then Throw CreateFormatException(EncodingScheme, "Warehouse code", EncodedWarehouse, "decodes to a value that does not adhere to the validation expression")
        Return Warehouse
    End Function

    ''' <summary>
    ''' Same approach as IsWarehouseValid over two bytes. A NUL in either byte is removed, leaving
    ''' one character that cannot match the two-character pattern.
    ''' </summary>
    Protected Shared Function IsAisleValid(EncodedAisle As UInt64) As Boolean
        Dim ret As Boolean = True

        Dim bw As New Utility.ByteWriter()
        bw.WriteUInt16(CType(EncodedAisle And &HFFFF, UInt16))
        If Not (Regex.IsMatch(Text.Encoding.ASCII.GetString(bw.ToArray(), 0, bw.ToArray().Length).Trim().Replace(vbNullChar, ""), AisleRegexPattern)) Then ret = False

        Return ret
    End Function

    ''' <summary>
    ''' The two ASCII bytes are read back as one UInt16 by ByteReader. DecodeAisle writes that value
    ''' with ByteWriter, so the round trip depends on both using the same byte order.
    ''' </summary>
    Protected Shared Function EncodeAisle(Aisle As String) As UInt16
        If Aisle.Length < MinAisleRefLength Then Throw CreateFormatException(EncodingScheme, "Aisle", Aisle, "has too few characters")
        If Aisle.Length > MaxAisleRefLength Then Throw CreateFormatException(EncodingScheme, "Aisle", Aisle, "has too many characters")
        If Not (Regex.IsMatch(Aisle, AisleRegexPattern)) Then Throw CreateFormatException(EncodingScheme, "Aisle", Aisle, "does not adhere to the reference validation expression")

        Dim bytes As Byte() = Text.Encoding.ASCII.GetBytes(Aisle)
        Return New Utility.ByteReader(bytes).ReadUInt16()
    End Function

    ''' <summary>
    ''' A stored value whose bytes are not both digits or uppercase letters throws, and the Aisle
    ''' getter passes the exception on.
    ''' </summary>
    Protected Shared Function DecodeAisle(EncodedAisle As UInt64) As String
        Dim bw As New Utility.ByteWriter()
        bw.WriteUInt16(CType(EncodedAisle And &HFFFF, UInt16))
        Dim Aisle As String = Text.Encoding.ASCII.GetString(bw.ToArray(), 0, bw.ToArray().Length).Trim().Replace(vbNullChar, "")
        If Not (Regex.IsMatch(Aisle, AisleRegexPattern)) Then Throw CreateFormatException(EncodingScheme, "Aisle code", EncodedAisle, "decodes to a value that does not adhere to the validation expression")
        Return Aisle
    End Function

End Class
