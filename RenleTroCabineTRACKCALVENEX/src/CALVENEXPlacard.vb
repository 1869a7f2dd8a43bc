Imports System.Text
Imports System.Text.RegularExpressions
Imports RenleTro.RFID.EPCglobal
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.EPCEncoding
Imports RenleTro.Utility
Imports RenleTro.CabineTRACK.CALVENEX.MelleLio

''' <summary>
''' Represents a Placard tag in general terms.
''' </summary>
<CLSCompliant(false)>
Public Class CALVENEXPlacard
    Inherits MelleLioTag
    Implements IComparable(Of CALVENEXPlacard)
    Implements IEquatable(Of CALVENEXPlacard)

    ''' <summary>
    ''' Equals 7 + 256 + 12288 = 12551 (&amp;H3107): 6 * 2048 sets bits 11 and up, 1 * 256 sets
    ''' bit 8, and 7 fills the low bits.
    ''' </summary>
    Public Const DefaultPC As UShort = 7+(1*256)+(6*2048) 'corresponds to the default protocol control
    Public Const NumBits As Integer = 96

    Public Const EncodingScheme = "CALVENEX-Placard"
    Public Const UriTagType = "calvenex-placard"
    Public Const UriRegexPatternPrefix = "urn:mellelio:tag:calvenex-placard:"

    Private Const InlineLegacyHeaderPattern = "(1)"
    Private Const InlineLegacySubHeaderPattern = "(0)"
    Private Const InlineColorCodePattern = "[0-9A-Z]{1,4}"
    ''' <summary>
    ''' The whole code, not just a part of it, must match.
    ''' </summary>
    Private Const ColorCodePattern = "^" & InlineColorCodePattern & "$"
    Public Const UriRegexPatternTagBody As String = InlineLegacyHeaderPattern & "\." & _
                                                    InlineLegacySubHeaderPattern & "\." & _
                                                    InlineColorCodePattern
    ''' <summary>
    ''' The prefix may be in any case, but (?-i) turns case matching back on, so the colour code
    ''' must be uppercase: "URN:MELLELIO:TAG:calvenex-placard:1.0.RED" matches, while
    ''' "...:1.0.red" does not.
    ''' </summary>
    Public Const UriRegexPatternTag As String = "^(?i)" & UriRegexPatternPrefix & "(?-i)" & UriRegexPatternTagBody & "$"
    Public Const UriRegexPatternTagShort As String = "^(?i)" & UriTagType & ":" & "(?-i)" & UriRegexPatternTagBody & "$"

    Public Const MinHeaderValue As Byte = &H1
    Public Const MaxHeaderValue As Byte = &H1
    Public Const MinSubHeaderValue As Byte = &H0
    Public Const MaxSubHeaderValue As Byte = &H0

    Public Const MinColorCodeRefLength As Integer = 1
    Public Const MaxColorCodeRefLength As Integer = 4
    Public Const MinColorCodeNumericValue As UInteger = 0
    Public Const MaxColorCodeNumericValue As UInteger = UInteger.MaxValue

    ''' <summary>
    ''' Creates new instance based on default settings.
    ''' </summary>
    Public Sub New(ByVal ColorCode As String)
        ' Min and Max header values are equal (1), and so are the subheader values (0), so a
        ' new placard always has header 1 and subheader 0.
        MyBase.New(MinHeaderValue, MinHeaderValue, MinSubHeaderValue, MinSubHeaderValue)
        ' Goes through EncodeColorCode, so an empty, too long or unencodable code makes the
        ' constructor throw.
        Me.ColorCode = ColorCode
    End Sub

    Protected Friend Sub New(ByVal Gen2PC As UShort, ByVal EPCData() As UShort)
        MyBase.New()

        Dim tagType As Byte = ParseTagType(Gen2PC)
        ' Only tag type &H3 is accepted, and it is checked before any EPC data is decoded.
        If tagType <> &H3 Then Throw New ArgumentException(String.Format("{0} is not a " & EncodingScheme & " pc value [{1}]",Gen2PC,tagType),NameOf(Gen2PC))
        DecodeTagByScheme(Me,&H3,Gen2PC,EPCData)
    End Sub

    #Region "Encoded Properties and Fields"
    ''' <summary>
    ''' The color code encoded in this tag
    ''' </summary>
    Public Property ColorCode As String
        Get
            Return Me.GetEncodingStringForField(NameOf(ColorCode),&H1,4,AddressOf DecodeColorCode)
        End Get
        Set(ByVal value As String)
            Me.SetEncodingStringForField(NameOf(ColorCode),&H1,4,AddressOf EncodeColorCode,value)
        End Set
    End Property
    #End Region

    #Region "Overrides and Interface Implementations"

    Public Overrides Function GetEncodingString() As String
        ' Produces the short URI form, for example "calvenex-placard:1.0.RED", which
        ' ParseTagEncodingURI accepts.
        Return String.Format(UriTagType & ":{0}.{1}.{2}", _
                             GetHeader(Me), _
                             GetSubheaderString(Me), _
                             ColorCode)
    End Function

    Public Function CompareTo(obj As Object) As Integer
        ' Objects that are not a MelleLioTag are passed on as Nothing.
        Return Compare(Me,TryCast(obj,MelleLioTag))
    End Function

    Public Function CompareTo(other As CALVENEXPlacard) As Integer Implements IComparable(Of CALVENEXPlacard).CompareTo
        Return Compare(Me,other)
    End Function

    Public Overloads Function Equals(other As CALVENEXPlacard) As Boolean Implements IEquatable(Of CALVENEXPlacard).Equals
        ' Equality follows Compare, so any two tags that compare as 0 count as equal.
        Return Compare(Me,other) = 0
    End Function
    ''' <summary>
    ''' Compares the two tags.
    ''' </summary>
    Public Shared Shadows Function Compare(ByVal v1 As MelleLioTag, ByVal v2 As MelleLioTag) As Integer
        Return MelleLioTag.Compare(v1,v2)
    End Function
    #End Region

    #Region "Static Utility Functions"
    ''' <summary>
    ''' Attempts to convert the provided tag data to an instance, suitable for writing.
    ''' </summary>
    Public Shared Shadows Function TryConvertTagDataToCALVENEXPlacard(ByVal Data() As UShort) As CALVENEXPlacard
        If Data Is Nothing Then Return Nothing
        'data should have exactly 7 words in it - 1 for PC and 6 for EPC data
        If Data.Length <> 7 Then Return Nothing
        ' Word 0 is the PC; words 1 to 6 are the 96 EPC bits (6 x 16 = NumBits).
        Dim pc As UShort = Data(0)
        Dim epcData() As UShort = GetSubset(Of UShort)(Data,1,6)
        Return TryConvertTagDataToCALVENEXPlacard(pc,epcData)
    End Function

    ''' <summary>
    ''' Attempts to convert the provided tag data to an instance, suitable for writing.
    ''' </summary>
    Public Shared Shadows Function TryConvertTagDataToCALVENEXPlacard(ByVal Gen2PC As UShort, ByVal EPCData() As UShort) As CALVENEXPlacard
        If EPCData Is Nothing Then Return Nothing
        'data should have exactly 6 words in it - representing 6 words worth of EPC Data
        If EPCData.Length <> 6 Then Return Nothing
        ' If the data decodes to some other tag type, TryCast gives Nothing.
        Return TryCast(TagByRFIDConversionProxy.DecodeTagByData(Gen2PC,EPCData), CALVENEXPlacard)
    End Function

    ''' <summary>
    ''' Attempts to convert the provided raw URI to a tag representation.
    ''' </summary>
    Public Shared Shadows Function TryConvertRawURItoCALVENEXPlacard(ByVal RawURI As String) As CALVENEXPlacard
        If String.IsNullOrWhiteSpace(RawURI) Then Return Nothing
        Return TryCast(TagByRFIDConversionProxy.DecodeTagByRawURI(RawURI), CALVENEXPlacard)
    End Function

    ''' <summary>
    ''' Attempts to convert a pure tag hex string to an instance, suitable for writing.
    ''' </summary>
    Public Shared Shadows Function TryConvertTagHexToCALVENEXPlacard(ByVal HexString As String) As CALVENEXPlacard
        If String.IsNullOrWhiteSpace(HexString) Then Return Nothing
        Return TryCast(TagByRFIDConversionProxy.DecodeTagByHex(HexString), CALVENEXPlacard)
    End Function
    ''' <summary>
    ''' Attempts to convert a legacy CALVENEX placard description to the RFID EPCEncoding family.
    ''' </summary>
    Public Shared Shadows Function TryConvertTagDataToEPCEncoding(ByVal Gen2PC As UShort,ByVal EPCData() As UShort) As EPCEncoding
        Try
            ' Builds the PC as 4 hex digits, a colon, then 4 hex digits per word with no
            ' separator; PC 12551 with 6 words gives "3107:" followed by 24 hex digits.
            Dim rawUri As String = Gen2PC.ToString("X4") & ":" & ArrayEx.AsString(Of UShort)(EPCData,"X4","")
            Dim td As EPCEncoding = Nothing
            Dim bValid As Boolean = EPCEncoding.TryParse(rawUri,td)
            Return td
        Catch ex As Exception
            ' Any failure, including a Nothing EPCData, ends up as Nothing instead of an
            ' exception.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Attempts to convert a pure tag hex string to an RFID EPCEnconding family member.
    ''' </summary>
    Public Shared Shadows Function TryConvertTagHexToEPCEncoding(ByVal TagHex As String) As EPCEncoding
        Try
            Dim htd As EPCEncoding = Nothing
            Dim bValid As Boolean = EPCEncoding.TryParse(TagHex,htd)
            Return htd
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Attempts to convert a raw URI to an RFID EPCEnconding family member.
    ''' </summary>
    Public Shared Shadows Function TryConvertRawURIToEPCEncoding(ByVal RawURI As String) As EPCEncoding
        Try
            Dim uritd As EPCEncoding = Nothing
            EPCEncoding.TryParse(RawURI,uritd)
            Return uritd
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    #End Region

    #Region "Built-in URI Parsing"
    ''' <summary>
    ''' Attempts to parse the give URI into a tag encoding.
    ''' Supported inputs include both the full URI and its short form.
    ''' </summary>
    Public Shared Shadows Function ParseTagEncodingURI(ByVal Uri As String) As CALVENEXPlacard
        ' Adding the prefix lets a single pattern handle both the short and the full form.
        If Regex.IsMatch(Uri,UriRegexPatternTagShort) Then Uri = "urn:mellelio:tag:" & Uri
        If Regex.Match(Uri,UriRegexPatternTag).Success Then
            ' Split input into multiple parts.
            Dim match As String = Uri.Split(":"c)(4)
            Dim tagComponents As String() = match.Split("."c)
            ' The pattern only admits "1" and "0" here, so Byte.Parse cannot fail.
            Dim headerValue As Byte = Byte.Parse(tagComponents(0))
            Dim subHeaderValue As Byte = Byte.Parse(tagComponents(1))
            Dim colorCode As String = tagComponents(2)

            Try
                ' The constructor applies the colour code rules, so an invalid code surfaces
                ' as an exception from this call.
                Return New CALVENEXPlacard(colorCode)
            Catch ex As Exception
                Throw ex
            End Try
        Else
            ' Any input that does not match either form ends here; TryParseTagEncodingURI
            ' turns this into False.
            Throw ArgumentMustBeURI(EncodingScheme,Uri)
        End If
    End Function

    ''' <summary>
    ''' Attempts to parse a complete Tag Encoding URI into an CALVENEXPlacard instance.
    ''' </summary>
    Public Shared Shadows Function TryParseTagEncodingURI(ByVal Str As String, ByRef Tag As CALVENEXPlacard) As Boolean
        ' Any exception gives False and leaves Tag as Nothing.
        Try
            Tag = ParseTagEncodingURI(Str)
            Return True
        Catch ex As Exception
            Tag = Nothing
            Return False
        End Try
    End Function
    #End Region

    #Region "Usage Methods"
    ''' <summary>
    ''' Checks to see if the specified value is a valid Gen2PC for this tag.
    ''' </summary>
    Public Shared Shadows Function IsValidGen2PC(ByVal Gen2PC As UShort) As Boolean
        ' "Not x <> y" is the same as x = y; all three checks must pass.
        Return _
            Not GetProtocol(Gen2PC) <> Protocol.AlienSolteria AndAlso _
            ValidateEPCCompactionState(Gen2PC) AndAlso _
            ParseTagType(Gen2PC) = &H3 'CALVENEX Placard
    End Function

    ''' <summary>
    ''' Checks to see if the specified value is a valid ColorCode for this tag.
    ''' </summary>
    Public Shared Shadows Function IsValidColorCode(ByVal ColorCode As String,Optional ByRef Reason As String = Nothing) As Boolean
        If ColorCode Is Nothing Then
            Reason = "Not Initialized!"
            Return false
        End If
        ' The code is trimmed first, so " RED " passes the length and pattern checks.
        ColorCode = ColorCode.Trim()
        If ColorCode.Length = 0 then
            Reason = "Cannot Be Empty"
            Return false
        End If
        if ColorCode.Length > MaxColorCodeRefLength Then
            Reason = "Too Long"
            Return false
        End If
        If Not Regex.IsMatch(ColorCode,ColorCodePattern) Then
            Reason = "Not Encodable"
            Return False
        End If
        Reason = Nothing
        return True
    End Function

    Public Function IsValid() As Boolean
        Dim bValid As Boolean = False
        ' Each later check runs only if every earlier one passed.
        bValid = ValidateHeader(Me, MinHeaderValue, MaxHeaderValue, 15)
        If bValid Then bValid = ValidateSubHeader(Me, MinSubHeaderValue, MaxSubHeaderValue, 7)
        if bValid Then bValid = IsColorCodeValid(GetEncodedColorCode(Me))
        If bValid Then bValid = ValidateVariableRegion(Me, MinColorCodeNumericValue, MaxColorCodeNumericValue)
        Return bValid
    End Function
    #End Region

    #Region "Protected Overrides"
    Protected Overrides ReadOnly Property _EncodingScheme As String
        Get
            Return EncodingScheme
        End Get
    End Property
    Protected Overrides ReadOnly Property _UriTagType As String
        Get
            Return UriTagType
        End Get
    End Property
    #End Region

    #Region "Helper Functions and Methods"
    Protected Shared Function IsColorCodeValid(ByVal EncodedColorCode As ULong) As Boolean
        Dim bw As New ByteWriter
        ' Masking to the low 32 bits before CUInt keeps a wider ULong from overflowing the
        ' conversion.
        bw.Write32(CUInt(EncodedColorCode And MaxColorCodeNumericValue))
        'since color codes are encoded differently than everything else, we cannot use the standard validation routine.
        Return Regex.IsMatch(Encoding.ASCII.GetString(bw.ToByteArray,0,bw.ToByteArray.Length).Trim().Replace(vbNullChar,""),ColorCodePattern)
    End Function
    Protected Shared Function EncodeColorCode(ByVal ColorCode As String) As UInteger
        ' Trimmed like IsValidColorCode and the decode trim, so a code the validator passes encodes.
        ColorCode = ColorCode.Trim()
        ' Length is checked before the pattern, so the reason names the first rule that was
        ' broken.
        If ColorCode.Length < MinColorCodeRefLength Then Throw ArgumentMustBeValue(EncodingScheme,NameOf(ColorCode),ColorCode,"Too Short")
        If ColorCode.Length > MaxColorCodeRefLength Then Throw ArgumentMustBeValue(EncodingScheme,NameOf(ColorCode),ColorCode,"Too Long")
        If Not Regex.IsMatch(ColorCode,ColorCodePattern) Then Throw ArgumentMustBeValue(EncodingScheme,NameOf(ColorCode),ColorCode,"Invalid Characters")
        ' Pads to exactly 4 bytes so ReadU32 always has a full word; "RED" becomes "RED ", and
        ' the padding space is trimmed again on decode.
        Dim bytes As Byte() = Encoding.ASCII.GetBytes(ColorCode.PadRight(MaxColorCodeRefLength," "c))
        ' Round-tripping relies on ByteReader.ReadU32 and ByteWriter.Write32 using the same
        ' byte order.
        Return New ByteReader(bytes).ReadU32()
    End Function
    Protected Shared Function DecodeColorCode(ByVal EncodedColorCode As ULong) As String
        Dim bw As New ByteWriter
        bw.Write32(CUInt(EncodedColorCode And MaxColorCodeNumericValue))
        ' Trailing pad spaces and any zero bytes are stripped, so an unused byte never shows
        ' up in the decoded code.
        Dim sColorCode As String = Encoding.ASCII.GetString(bw.ToByteArray,0,bw.ToByteArray.Length).Trim().Replace(vbNullChar,"")
        'since color codes are encoded differently than everything else, we cannot use the standard validation routine.
        If Not Regex.IsMatch(sColorCode,ColorCodePattern) Then
            ' Because this throws, reading ColorCode on a tag whose stored bytes are not a
            ' valid code throws as well.
            Throw ArgumentMustBeValue(EncodingScheme,NameOf(EncodedColorCode),EncodedColorCode,"Not Decodable")
        End If
        Return sColorCode
    End Function
    #End Region
End Class
