' Packs and unpacks a 96-bit tag identifier made of a process code, a letter-prefixed item number,
' a mirrored process code, manufacturer, plant and station codes, a shift date, a shift and a
' serial number. The filter value is not in those 96 bits; it is carried as the AFI of the
' protocol-control word. Properties read and write each field through the MelleLioTag bit-range
' helpers at fixed (start, width) pairs that tile bits 0 to 95 exactly, and shared Encode/Decode
' functions turn the item number and date into packed integers and back. Tags are built from field
' values, from a tag URI that is checked whole by a regex before it is split, or from raw PC/EPC
' words and hex through TryConvert factories that return Nothing instead of throwing. IsValid
' re-checks all nine data fields, since the raw-word constructor itself only checks the AFI.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports RenleTro.RFID.EPCglobal.LLRP.TagData
Imports RenleTro.BasicLib.EncodingLib.NumericEncoding
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.Utility
Imports RenleTro.CabineTRACK.CALVENEX.MelleLio
Imports RenleTro.BasicLib.EncodingLib

''' <summary>
''' Ordering and equality are both delegated to the MelleLioTag comparison, so Equals is true
''' exactly when that comparison returns 0.
''' </summary>
<CLSCompliant(False)> _
Public Class CALVENEX96
  Inherits MelleLioTag
  Implements IComparable(Of CALVENEX96)
  Implements IEquatable(Of CALVENEX96)
  Implements IAWCTag

#Region "Constants"
  ''' <summary>
  ''' 96 bits are six 16-bit EPC words; the default constructor derives its word count from this.
  ''' </summary>
  Public Const NumBits As Integer = 96

  Public Const EncodingScheme As String = "CALVENEX-96"
  ''' <summary>
  ''' The lower-case tag type is both the segment after "urn:mellelio:tag:" in a full URI and the
  ''' start of the short URI form.
  ''' </summary>
  Public Const UriTagType As String = "calvenex-96"

  Public Const UriRegexPatternPrefix As String = "urn:mellelio:tag:calvenex-96:"

#Region "Range Constants"
  ''' <summary>
  ''' 0 to 7 is exactly what the three low AFI bits kept by AFIToFilterValue can hold.
  ''' </summary>
  Public Const MinFilterValue As Byte = 0
  Public Const MaxFilterValue As Byte = 7

  ''' <summary>
  ''' ProcCode and ProcCodeCheck are each 3 bits wide, so all eight ProcessCodes values fit.
  ''' </summary>
  Public Const MinProcCode As Byte = 0
  Public Const MaxProcCode As Byte = 7

  ''' <summary>
  ''' Item number lengths count the leading letter, so 7 to 13 characters are accepted by
  ''' EncodeItemNumber.
  ''' </summary>
  Public Const MinItemRefLength As Integer = 7 + 0
  Public Const MaxItemRefLength As Integer = 7 + 6

  Public Const MinItemAlphaCodeValue As Byte = 0
  Public Const MaxItemAlphaCodeValue As Byte = 3

  Public Const MinItemNumericValue As ULong = 0
  ''' <summary>
  ''' 999999999999 is below 2^40 = 1099511627776, so the numeric part fits in the 40 bits under the
  ''' 2-bit alpha code.
  ''' </summary>
  Public Const MaxItemNumericValue As ULong = 999999999999

  ''' <summary>
  ''' Stored in 8 bits; zero is excluded by the range even though the bits could hold it.
  ''' </summary>
  Public Const MinMfrCode As Byte = 1
  Public Const MaxMfrCode As Byte = 255

  ''' <summary>
  ''' Plant and station codes are 5 bits each, so 31 is the largest value; zero is excluded.
  ''' </summary>
  Public Const MinPlantCode As Byte = 1
  Public Const MaxPlantCode As Byte = 31

  ''' <summary>
  ''' EncodeShiftDate stores Year - 2000, so this range gives offsets 8 to 31, which fit the 5 year
  ''' bits of the 14-bit date field.
  ''' </summary>
  Public Const MinShiftDate As DateTime = #1/1/2008#
  Public Const MaxShiftDate As DateTime = #12/31/2031#
  Public Const MinStationId As Byte = 1
  Public Const MaxStationId As Byte = 31

  ''' <summary>
  ''' Shift takes 2 bits; the value 0 is excluded.
  ''' </summary>
  Public Const MinShift As Byte = 1
  Public Const MaxShift As Byte = 3

  ''' <summary>
  ''' 16383 = 2^14 - 1, the largest value of the 14-bit serial field.
  ''' </summary>
  Public Const MinSerialNumber As UShort = 1
  Public Const MaxSerialNumber As UShort = 16383
#End Region

#Region "DateTime Format Constants"
  ' http://msdn.microsoft.com/en-us/library/aa346358(v=vs.71).aspx
  Public Const ShiftDateFormat As String = "yyyy-MM-dd"
#End Region


#Region "Regular Expression Strings"
  Private Const PtrnFilterValue As String = "[0-3]"
  Private Const PtrnProcCode As String = "[0-7]"
  ''' <summary>
  ''' One of the four alpha letters followed by 7 to 12 digits, so a URI item reference is 8 to 13
  ''' characters.
  ''' </summary>
  Private Const PtrnItemRef As String = "[WXTP][0-9]{7,12}"
  ' MfrCode    1-255 => 1-9, 10-99, 100-199, 200-249, 250-255 => [1-9]|[1-9][0-9]|1[0-9][0-9]|2[0-4][0-9]|25[0-5]
  Private Const PtrnMfrCode As String = "([1-9]|[1-9][0-9]|1[0-9][0-9]|2[0-4][0-9]|25[0-5])"
  ' PlantCode  1-31  => 1-9, 10-20, 21-31 => [1-9]|[1-2][0-9]|3[0-1]
  Private Const PtrnPlantCode As String = "([1-9]|[1-2][0-9]|3[0-1])"
  ' StationId  1-31  => 1-9, 10-20, 21-31 => [1-9]|[1-2][0-9]|3[0-1]
  Private Const PtrnStationId As String = "([1-9]|[1-2][0-9]|3[0-1])"
  ' ShiftDate YYYY-MM-DD => YYYY = 2008-2031, MM = 1-12, DD = 1-31 =>
  '   YYYY = 2008-2019 => 200[8-9]|20[1-2][0-9], 2020-2031 => 203[0-1]
  '   => 200[8-9]|20[1-2][0-9]|203[0-1]
  '   MM => 1-9, 10-12 => 0?[1-9]|1[0-2]
  '   DD => 1-9, 10-19, 20-31 => 0?[1-9]|[1-2][0-9]|3[0-1]
  Private Const PtrnShiftDate As String = "(200[8-9]|20[1-2][0-9]|203[0-1])" & _
    "-(0?[1-9]|1[0-2])-(0?[1-9]|[1-2][0-9]|3[0-1])"
  ' Shift      1-3   => 1-3 => [1-3]
  Private Const PtrnShift As String = "[1-3]"
  ' SerialNum  1-16383 => 1-9, 10-99, 100-999, 1000-9999, 10000-15999, 16000-16299, 16300-16379, 16380-16383 =>
  '   [1-9]|[1-9][0-9]|[1-9][0-9][0-9]|[1-9][0-9][0-9][0-9]|1[0-5][0-9][0-9][0-9]|16[0-2][0-9][0-9]|163[0-7][0-9]|1638[0-3]
  Private Const PtrnSerialNum As String = "([1-9]|[1-9][0-9]|[1-9][0-9][0-9]|[1-9][0-9][0-9][0-9]|1[0-5][0-9][0-9][0-9]|16[0-2][0-9][0-9]|163[0-7][0-9]|1638[0-3])"

  ' CALVENEX-96 tag body Uri regex pattern
  Public Const UriRegexPatternTagBody As String = PtrnFilterValue & "\." &
    PtrnProcCode & "\." & PtrnItemRef & "\." & PtrnProcCode & "\." &
    PtrnMfrCode & "\." & PtrnPlantCode & "\." & PtrnStationId & "\." &
    PtrnShiftDate & "\." & PtrnShift & "\." & PtrnSerialNum

  ' CALVENEX-96 tag complete Uri regex pattern
  Public Const UriRegexPatternTag As String = "^(?i)" & UriRegexPatternPrefix &
    "(?-i)" & UriRegexPatternTagBody & "$"

  ' CALVENEX-96 tag short Uri regex pattern
  Public Const UriRegexPatternTagShort As String = "^(?i)" & UriTagType & ":" &
    "(?-i)" & UriRegexPatternTagBody & "$"
#End Region
#End Region

#Region "Constructors"
  ''' <summary>
  ''' Writes the single process code into both ProcCode and ProcCodeCheck, so ProcessCodesMatch is
  ''' true for the result.
  ''' </summary>
  Public Sub New(FilterValue As FilterValues, ProcCode As ProcessCodes, ItemNumber As String,
      MfrCode As Byte, PlantCode As Byte, StationId As Byte, ShiftDate As DateTime, Shift As Byte,
      SerialNumber As UShort)
    Me.New(FilterValue, ProcCode, ItemNumber, ProcCode, MfrCode, PlantCode, StationId, ShiftDate, Shift, SerialNumber)
  End Sub

  Protected Friend Sub New()
    ' NumBits \ 16 - 1 = 5 is a VB upper bound, so the array has six zeroed words, one 96-bit EPC.
    Me.New(&H3000US, New UShort(NumBits \ 16 - 1) {})
  End Sub

  ''' <summary>
  ''' Builds a tag from raw words; only the AFI of the PC word is checked here, and the data fields
  ''' stay unchecked until IsValid or a property getter reads them.
  ''' </summary>
  Protected Friend Sub New(Gen2PC As UShort, EPCData() As UShort)
    Dim AFI As Byte = GetAFIFromGen2PC(Gen2PC)

    ' AFI is a Byte, so only values above MaxFilterValue can fail this test.
    If (AFI < MinFilterValue) OrElse (AFI > MaxFilterValue) Then
      Throw New ArgumentException(String.Format("Gen2PC {0} has an invalid AFI ({1})", Gen2PC, AFI), "Gen2PC")
    End If

    Initialize(NumBits, Gen2PC, EPCData)
  End Sub

  ''' <summary>
  ''' Rebuilds the tag from the other tag's PC word and EPC words through the raw-word constructor,
  ''' so the same AFI check applies.
  ''' </summary>
  Public Sub New(CALVENEXTag As CALVENEX96)
    Me.New(CALVENEXTag.ProtocolControl, CALVENEXTag.EPCData)
  End Sub

  ''' <summary>
  ''' Field-value constructor: the base gets the AFI from the filter value, then each setter
  ''' range-checks and packs its field, and the first out-of-range field throws and aborts
  ''' construction.
  ''' </summary>
  Public Sub New(FilterValue As FilterValues, ProcCode As ProcessCodes, ItemNumber As String,
      ProcCodeCheck As ProcessCodes, MfrCode As Byte, PlantCode As Byte, StationId As Byte,
      ShiftDate As DateTime, Shift As Byte, SerialNumber As UShort)
    MyBase.New(NumBits, FilterValueToAFI(FilterValue))

    ' Setting FilterValue rebuilds the protocol-control word from the filter value alone.
    Me.FilterValue = FilterValue
    Me.ProcCode = ProcCode
    Me.ItemNumber = ItemNumber
    Me.ProcCodeCheck = ProcCodeCheck
    Me.MfrCode = MfrCode
    Me.PlantCode = PlantCode
    Me.StationId = StationId
    Me.ShiftDate = ShiftDate
    Me.Shift = Shift
    Me.SerialNumber = SerialNumber
  End Sub

  ''' <summary>
  ''' Same as the DateTime constructor, except the date comes as text; this is the path
  ''' ParseTagEncodingURI uses.
  ''' </summary>
  Public Sub New(FilterValue As FilterValues, ProcCode As ProcessCodes, ItemNumber As String,
      ProcCodeCheck As ProcessCodes, MfrCode As Byte, PlantCode As Byte, StationId As Byte,
      ShiftDateString As String, Shift As Byte, SerialNumber As UShort)
    MyBase.New(NumBits, FilterValueToAFI(FilterValue))

    Try
      Me.FilterValue = FilterValue
      Me.ProcCode = ProcCode
      Me.ItemNumber = ItemNumber
      Me.ProcCodeCheck = ProcCodeCheck
      Me.MfrCode = MfrCode
      Me.PlantCode = PlantCode
      Me.StationId = StationId

      Dim ParsedDate As DateTime = DateTime.MinValue
      ' yyyy-MM-dd is accepted, and the one-digit month and day the URI pattern allows. A Nothing
      ' provider means the current culture is used.
      If Not DateTime.TryParseExact(ShiftDateString, {ShiftDateFormat, "yyyy-M-d"}, Nothing, DateTimeStyles.None, ParsedDate) Then
        Throw New EPCFieldInvalidException(EncodingScheme, "ShiftDate", ShiftDateString)
      End If

      ' The parsed date still passes through the ShiftDate setter, so a well-formed date outside
      ' 2008-01-01 to 2031-12-31 is rejected by EncodeShiftDate.
      Me.ShiftDate = ParsedDate
      Me.Shift = Shift
      Me.SerialNumber = SerialNumber
    Catch ex As Exception
      Throw ex
    End Try
  End Sub
#End Region

  ' SUMMARY: Enumeration of CALVENEX-96 Filter Value Identifiers
  Public Enum FilterValues As Byte
    ' DESCRIPTION: Single Item
    SingleItem = 0
    ' DESCRIPTION: Grouping
    Grouping
    ' DESCRIPTION: Pallet
    Pallet
    ' DESCRIPTION: Reserved (3)
    _Reserved_3
    ' DESCRIPTION: Reserved (4)
    _Reserved_4
    ' DESCRIPTION: Reserved (5)
    _Reserved_5
    ' DESCRIPTION: Reserved (6)
    _Reserved_6
    ' DESCRIPTION: Reserved (7)
    _Reserved_7
  End Enum

  ' SUMMARY: Enumeration of CALVENEX-96 Process Code Identifiers
  Public Enum ProcessCodes As Byte
    Whitewood = 0
    Stained
    Finished
    Glazed

    _Reserved_4
    _Reserved_5
    _Reserved_6
    ' DESCRIPTION: Insert Panel
    InsertPanel
  End Enum
#Region "Primary Properties"
  ''' <summary>
  ''' The getter reads the filter from the AFI in the PC word, not from the 96 data bits.
  ''' </summary>
  Public Property FilterValue() As FilterValues
    Get
      Dim RetVal As FilterValues = AFIToFilterValue(GetAFI())
      ValidateFilterValue(RetVal)
      Return RetVal
    End Get
    Set(Value As FilterValues)
      ValidateFilterValue(Value)
      ' The whole protocol-control word is replaced with one built by FilterValueToGen2PC, not
      ' just its AFI bits.
      mProtocolControl = FilterValueToGen2PC(Value)
    End Set
  End Property

  ''' <summary>
  ''' The public way to change the process code; it writes both copies so they stay equal.
  ''' </summary>
  Public WriteOnly Property ProcCodes() As ProcessCodes
    Set(Value As ProcessCodes)
      ProcCode = Value
      ProcCodeCheck = Value
    End Set
  End Property
  Public Property ProcCode() As ProcessCodes
    Get
      ' Bits 0 to 2.
      Return CType(GetUInt64BitRange("ProcCode", 0, 3, MinProcCode, MaxProcCode), ProcessCodes)
    End Get
    Protected Set(value As ProcessCodes)
      SetBitRange("ProcCode", 0, 3, MinProcCode, MaxProcCode, CByte(value))
    End Set
  End Property

  ' SUMMARY: Item Manufacturer Reference Number
  Public Property ItemNumber() As String Implements IAWCTag.ItemNumber
    Get
      ' Bits 3 to 44, 42 bits, turned into text by DecodeItemNumber and written by
      ' EncodeItemNumber.
      Return GetStringBitRange("ItemNumber", 3, 42, AddressOf DecodeItemNumber)
    End Get
    Set(Value As String)
      SetBitRange("ItemNumber", 3, 42, AddressOf EncodeItemNumber, Value)
    End Set
  End Property

  ' SUMMARY: The Item Manufacturer Reference Number Alpha Code
  Public ReadOnly Property ItemAlphaCode() As Char
    Get
      ' Decodes the whole item number in order to take its first character, the alpha letter.
      Return ItemNumber(0)
    End Get
  End Property

  ' SUMMARY: The single digit Item Manufacturer Reference Number Alpha Code Value (0-3)
  ' Note: For string parsing: 
  '   "W" => 0, "X" => 1
  '   "T" => 2, "P" => 3
  Public ReadOnly Property ItemAlphaCodeValue() As Integer
    Get
      ' Bits 3 and 4 are the top two bits of the item field, the same value EncodeItemNumber
      ' shifts left by 40: W = 0, X = 1, T = 2, P = 3.
      Return CInt(GetUInt64BitRange("ItemAlphaCodeValue", 3, 2, MinItemAlphaCodeValue, MaxItemAlphaCodeValue))
    End Get
  End Property

  ' SUMMARY: The Item Manufacturer Reference Number Numeric Value (0-999999999999)
  Public ReadOnly Property ItemNumericValue() As ULong
    Get
      ' Bits 5 to 44 are the low 40 bits of the item field, the value produced by NumericEncoder.
      Return GetUInt64BitRange("ItemNumericValue", 5, 40, MinItemNumericValue, MaxItemNumericValue)
    End Get
  End Property

  ' SUMMARY: Processing Code Identifier Mirror
  Public Property ProcCodeCheck() As ProcessCodes
    Get
      ' Bits 45 to 47 repeat the process code; ProcessCodesMatch compares the two copies.
      Return CType(GetUInt64BitRange("ProcCodeCheck", 45, 3, MinProcCode, MaxProcCode), ProcessCodes)
    End Get
    Protected Set(value As ProcessCodes)
      SetBitRange("ProcCodeCheck", 45, 3, MinProcCode, MaxProcCode, CByte(value))
    End Set
  End Property

  ' SUMMARY: Supplier ID (1-255)
  Public Property MfrCode() As Byte
    Get
      ' Bits 48 to 55.
      Return CByte(GetUInt64BitRange("MfrCode", 48, 8, MinMfrCode, MaxMfrCode))
    End Get
    Set(Value As Byte)
      SetBitRange("MfrCode", 48, 8, MinMfrCode, MaxMfrCode, Value)
    End Set
  End Property

  ' SUMMARY: Plant ID (1-31)
  Public Property PlantCode() As Byte
    Get
      ' Bits 56 to 60.
      Return CByte(GetUInt64BitRange("PlantCode", 56, 5, MinPlantCode, MaxPlantCode))
    End Get
    Set(Value As Byte)
      SetBitRange("PlantCode", 56, 5, MinPlantCode, MaxPlantCode, Value)
    End Set
  End Property

  ' SUMMARY: Station ID (1-31)
  Public Property StationId() As Byte
    Get
      ' Bits 61 to 65.
      Return CByte(GetUInt64BitRange("StationId", 61, 5, MinStationId, MaxStationId))
    End Get
    Set(Value As Byte)
      SetBitRange("StationId", 61, 5, MinStationId, MaxStationId, Value)
    End Set
  End Property

  ' SUMMARY: Shift Date (2008-01-01 to 2031-12-31)
  Public Property ShiftDate() As DateTime
    Get
      ' Bits 66 to 79, 14 bits, packed by EncodeShiftDate as a 5-bit year offset over a 9-bit day
      ' of year.
      Return GetDateBitRange("ShiftDate", 66, 14, AddressOf DecodeShiftDate)
    End Get
    Set(Value As DateTime)
      SetDateBitRange("ShiftDate", 66, 14, AddressOf EncodeShiftDate, Value)
    End Set
  End Property

  ' SUMMARY: Year Value
  Public ReadOnly Property YearValue() As Byte
    Get
      ' For the allowed dates this is 8 to 31, the same offset EncodeShiftDate stores.
      Return ShiftDate.Year - 2000I
    End Get
  End Property

  ' SUMMARY: Day Of Year
  Public ReadOnly Property DayOfYear() As UShort
    Get
      Return ShiftDate.DayOfYear
    End Get
  End Property

  ' SUMMARY: Shift (1-3)
  Public Property Shift() As Byte
    Get
      ' Bits 80 and 81.
      Return CByte(GetUInt64BitRange("Shift", 80, 2, MinShift, MaxShift))
    End Get
    Set(Value As Byte)
      SetBitRange("Shift", 80, 2, MinShift, MaxShift, Value)
    End Set
  End Property

  ' SUMMARY: Serial Number (1-16383)
  Public Property SerialNumber() As UShort
    Get
      ' Bits 82 to 95, the last bits of the 96.
      Return CUShort(GetUInt64BitRange("SerialNumber", 82, 14, MinSerialNumber, MaxSerialNumber))
    End Get
    Set(Value As UShort)
      SetBitRange("SerialNumber", 82, 14, MinSerialNumber, MaxSerialNumber, Value)
    End Set
  End Property
#End Region

#Region "Derived Property"
  Public ReadOnly Property UniqueId() As ULong
    Get
      ' The 48 bits from bit 48 to the end cover MfrCode through SerialNumber and are read without
      ' range limits, so this is the raw packed number of those six fields.
      Return GetUInt64BitRange("UniqueId", 48, 48)
    End Get
  End Property

  Public ReadOnly Property ItemData() As String Implements IAWCTag.ItemDescription
    Get
      ' Enum values format as their names, for example "Finished.T00000001234.Finished", not as
      ' the digits used in the URI.
      Return $"{ProcCode}.{ItemNumber}.{ProcCodeCheck}"
    End Get
  End Property

  Public ReadOnly Property UniqueData() As String
    Get
      ' For example, manufacturer 12, plant 3, station 7, 2012-03-01, shift 2 and serial 150 give
      ' "12.3.7.2012-03-01.2.150".
      Return $"{MfrCode}.{PlantCode}.{StationId}.{ShiftDate:yyyy-MM-dd}.{Shift}.{SerialNumber}"
    End Get
  End Property

  Public ReadOnly Property ItemCode() As String
    Get
      ' The plant code is padded to two digits, so plant 3 and item "W00000001234" give
      ' "03W00000001234".
      Return String.Concat(PlantCode.ToString("00"), ItemNumber)
    End Get
  End Property

#End Region

#Region "Class Methods"
  ''' <summary>
  ''' Detects a tag whose two process-code copies disagree; the constructors that take one process
  ''' code and the ProcCodes setter cannot produce that.
  ''' </summary>
  Public Function ProcessCodesMatch() As Boolean
    Return ProcCode = ProcCodeCheck
  End Function

  Public Overrides Function GetEncodingString() As String
    ' FilterValue formats by enum name, for example "AFI: Pallet.", followed by ItemData and
    ' UniqueData.
    Return $"AFI: {FilterValue}.{ItemData}  GID: {UniqueData}"
  End Function

  Public Function GetDisplayString() As String
    Return String.Format("{0}.{1}", ItemData, UniqueData)
  End Function

  ''' <summary>
  ''' Non-generic entry point: the argument is narrowed to MelleLioTag and the MelleLioTag overload
  ''' does the comparison.
  ''' </summary>
  Public Overloads Function CompareTo(obj As Object) As Integer
    ' Any object that is not a MelleLioTag reaches the comparison as Nothing.
    Return CompareTo(TryCast(obj, MelleLioTag))
  End Function

  Public Overloads Function CompareTo(other As CALVENEX96) As Integer Implements IComparable(Of CALVENEX96).CompareTo
    ' Widens to MelleLioTag so that the comparison of the base class decides the order.
    Return CompareTo(DirectCast(other, MelleLioTag))
  End Function

  Public Overloads Function Equals(other As CALVENEX96) As Boolean Implements IEquatable(Of CALVENEX96).Equals
    Return CompareTo(DirectCast(other, MelleLioTag)) = 0
  End Function

  ''' <summary>
  ''' Shared form taking two base-class tags, so any two MelleLioTag values can be ordered with the
  ''' same rule.
  ''' </summary>
  Public Overloads Shared Function Compare(v1 As MelleLioTag, v2 As MelleLioTag) As Integer
    Return CompareTo(v1, v2)
  End Function

  ''' <summary>
  ''' Checks the nine data fields in bit order and stops at the first failure; the filter value is
  ''' not checked here.
  ''' </summary>
  Public Function IsValid() As Boolean
    Dim RetVal As Boolean = True

    'NOTE: The methods below assign RetVal false if a Bit Field is not within Range

    RetVal = IsUInt64BitRangeValid("ProcCode", 0, 3, MinProcCode, MaxProcCode)

    If RetVal Then
      ' The item field is read unchecked and judged by whether DecodeItemNumber accepts it, so
      ' both the alpha code and the numeric range are tested.
      RetVal = IsItemNumberValid(GetUInt64BitRange("ItemNumber", 3, 42))
    End If

    If RetVal Then
      RetVal = IsUInt64BitRangeValid("ProcCodeCheck", 45, 3, MinProcCode, MaxProcCode)
    End If

    If RetVal Then
      RetVal = IsUInt64BitRangeValid("MfrCode", 48, 8, MinMfrCode, MaxMfrCode)
    End If

    If RetVal Then
      RetVal = IsUInt64BitRangeValid("PlantCode", 56, 5, MinPlantCode, MaxPlantCode)
    End If

    If RetVal Then
      RetVal = IsUInt64BitRangeValid("StationId", 61, 5, MinStationId, MaxStationId)
    End If

    If RetVal Then
      ' The 14-bit field always fits a UShort; DecodeShiftDate rejects day 0, days past the year's
      ' end and dates outside the range.
      RetVal = IsShiftDateValid(CUShort(GetUInt64BitRange("ShiftDate", 66, 14)))
    End If

    If RetVal Then
      RetVal = IsUInt64BitRangeValid("Shift", 80, 2, MinShift, MaxShift)
    End If

    If RetVal Then
      RetVal = IsUInt64BitRangeValid("SerialNumber", 82, 14, MinSerialNumber, MaxSerialNumber)
    End If

    Return RetVal
  End Function
#End Region

#Region "Enhanced Factory Methods"

  ''' <summary>
  ''' Returns Nothing instead of throwing when Data is missing or is not the 8 words of the memory
  ''' map (StoredCRC, PC and the six EPC words).
  ''' </summary>
  Public Shared Function TryConvertTagDataToCALVENEX96(Data() As UShort) As CALVENEX96
    If (Data Is Nothing) Then
      Return Nothing
    End If

    ' Only the exact memory-map length is accepted; shorter or longer arrays give Nothing.
    If (Data.Length <> MemoryMap.EpcStartIndex + MemoryMap.EpcWordCount) Then
      Return Nothing
    End If

    ' The PC word and the EPC words are taken out of the memory map and passed to the PC/EPC
    ' overload.
    Return TryConvertTagDataToCALVENEX96(Data(MemoryMap.CtrlEpcWordsIndex),
        ArrayEx.GetSubset(Data, MemoryMap.EpcStartIndex, MemoryMap.EpcWordCount))
  End Function

  Public Shared Function TryConvertTagDataToCALVENEX96(Gen2PC As UShort, EPCData() As UShort) As CALVENEX96
    If (EPCData Is Nothing) Then
      Return Nothing
    End If

    ' Exactly EpcWordCount words are needed; any other count gives Nothing.
    If (EPCData.Length <> MemoryMap.EpcWordCount) Then
      Return Nothing
    End If

    ' The words become hex and are decoded by the general converter, so a valid tag of another
    ' scheme also yields Nothing.
    Return TryCast(TryConvertTagDataToEPCEncoding(Gen2PC, EPCData), CALVENEX96) ' returns CALVENEX96 or null (wrong type)
  End Function

  Public Shared Function TryConvertTagHexToCALVENEX96(HexString As String) As CALVENEX96
    If (String.IsNullOrEmpty(HexString)) Then
      Return Nothing
    End If

    Return TryCast(TryConvertTagHexToEPCEncoding(HexString), CALVENEX96) ' returns CALVENEX96 or null (wrong type)
  End Function

  Public Shared Function TryConvertRawURItoCALVENEX96(RawURI As String) As CALVENEX96
    If (String.IsNullOrEmpty(RawURI)) Then
      Return Nothing
    End If

    Return TryCast(TryConvertRawURIToEPCEncoding(RawURI), CALVENEX96) ' returns CALVENEX96 or null (wrong type)
  End Function

  ' SUMMARY: Attempts to convert Tag Hex to CALVENEX-96 (as an EPCEncoding)
  Public Overloads Shared Function TryConvertTagHexToEPCEncoding(TagHex As String) As EPCEncoding
    Try
      Dim TmpEncoding As EPCEncoding = Nothing

      TryConvertTagHexToEPCEncoding(TagHex, TmpEncoding)

      Return TmpEncoding
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Overloads Shared Function TryConvertTagDataToEPCEncoding(Gen2PC As UShort, EPCData() As UShort) As EPCEncoding
    Try
      ' The PC word becomes four hex digits, then a space, then each EPC word as four hex digits
      ' with no separator, for example "3000 " followed by 24 hex digits for six words.
      Dim TagHex As String = String.Concat(Gen2PC.ToString("X4"), " ", ArrayEx.AsString(EPCData, "X4", ""))

      Dim TmpEncoding As EPCEncoding = Nothing
      TryConvertTagHexToEPCEncoding(TagHex, TmpEncoding)

      Return TmpEncoding
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ' SUMMARY: Attempts to convert Raw Uri to CALVENEX-96 (as an EPCEncoding)
  Public Overloads Shared Function TryConvertRawURIToEPCEncoding(RawURI As String) As EPCEncoding
    Try
      Dim TmpEncoding As EPCEncoding = Nothing

      TryConvertRawURIToEPCEncoding(RawURI, TmpEncoding)

      Return TmpEncoding
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function ParseTagEncodingURI(Uri As String) As CALVENEX96
    ' A short form such as "calvenex-96:1.2.T1234567.2.12.3.7.2012-3-1.2.150" gets the full prefix
    ' added so one pattern check covers both forms.
    If Regex.IsMatch(Uri, UriRegexPatternTagShort) Then
      Uri = "urn:mellelio:tag:" & Uri
    End If

    ' (?i) makes only the prefix case-insensitive; the body stays case-sensitive, so the item
    ' letter must be upper case.
    If Regex.Match(Uri, UriRegexPatternTag).Success Then
      ' Splitting "urn:mellelio:tag:calvenex-96:body" on ":" puts the body at index 4. The body then
      ' splits on "." into the ten fields that the pattern has already checked.
      Dim MatchSplit() As String = Uri.Split(CChar(":"))(4).Split(CChar("."))

      ' The regex has already limited each numeric field to digits within its range, so these
      ' Parse calls succeed.
      Dim FilterValue As FilterValues = CType(Byte.Parse(MatchSplit(0)), FilterValues)
      Dim ProcCode As ProcessCodes = CType(Byte.Parse(MatchSplit(1)), ProcessCodes)
      Dim ItemRef As String = MatchSplit(2)
      Dim ProcCodeCheck As ProcessCodes = CType(Byte.Parse(MatchSplit(3)), ProcessCodes)
      Dim MfrCode As Byte = Byte.Parse(MatchSplit(4))
      Dim PlantCode As Byte = Byte.Parse(MatchSplit(5))
      Dim StationId As Byte = Byte.Parse(MatchSplit(6))
      Dim ShiftDate As String = MatchSplit(7)
      Dim shift As Byte = Byte.Parse(MatchSplit(8))
      Dim SerialNumber As UShort = UShort.Parse(MatchSplit(9))

      Try
        ' The constructor still checks what the regex cannot, such as whether the item number
        ' encodes and whether the date really exists, for example 2013-2-30.
        Return New CALVENEX96(FilterValue, ProcCode, ItemRef, ProcCodeCheck,
            MfrCode, PlantCode, StationId, ShiftDate, shift, SerialNumber)
      Catch ex As Exception
        Throw ex
      End Try
    Else
      ' The message carries the whole URI, not the name of the field that failed.
      Throw New EPCFieldInvalidException(EncodingScheme, Uri)
    End If
  End Function

  ''' <summary>
  ''' Turns any exception from parsing or construction into False and sets Tag to Nothing, so the
  ''' caller never gets a partly built tag.
  ''' </summary>
  Public Shared Function TryParseTagEncodingURI(Str As String, ByRef Tag As CALVENEX96) As Boolean
    Try
      Tag = ParseTagEncodingURI(Str)
      Return True
    Catch ex As Exception
      Tag = Nothing
      Return False
    End Try
  End Function

#End Region
  ' SUMMARY: Gets the AFI Value for the specified FilterValue
  Public Shared Function FilterValueToAFI(FilterValue As FilterValues) As Byte
    ' Or-ing with 0 leaves the value unchanged, so the AFI equals the filter value's number.
    Return 0 Or CByte(FilterValue)
  End Function

  ' SUMMARY: Gets the FilterValue for the specified AFI Value
  Public Shared Function AFIToFilterValue(AFI As Byte) As FilterValues
    ' Only the low three bits are kept, for example AFI 13 (binary 1101) gives filter value 5.
    Return CType((AFI And &H7), FilterValues)
  End Function

  Public Shared Function FilterValueToGen2PC(FilterValue As FilterValues) As UShort
    ' The first argument is the AFI of the default filter value, SingleItem, the same value
    ' IsValidGen2PC requires as the scheme.
    Return CreateGen2PC(FilterValueToAFI(Nothing), False, FilterValueToAFI(FilterValue))
  End Function

  Public Shared Function Gen2PCToFilterValue(Gen2PC As UShort) As FilterValues
    Return AFIToFilterValue(GetAFIFromGen2PC(Gen2PC))
  End Function

  Public Shared Function IsValidGen2PC(Gen2PC As UShort) As Boolean
    ' The scheme read from the PC word must equal the AFI of SingleItem, before the general
    ' EPCEncoding check runs.
    If (GetSchemeFromGen2PC(Gen2PC) <> FilterValueToAFI(Nothing)) Then
      Return False
    End If

    If Not EPCEncoding.IsValidGen2PC(Gen2PC) Then
      Return False
    End If

    ' Get AFI
    Dim AFI As Byte = GetAFIFromGen2PC(Gen2PC)

    Try
      AFIToFilterValue(AFI)
    Catch ex As Exception
      Return False
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Valid exactly when EncodeItemNumber succeeds, so length, alpha letter, numeric encoding and
  ''' range are all checked.
  ''' </summary>
  Public Shared Function IsValidItemNumber(ItemNumber As String) As Boolean
    Try
      EncodeItemNumber(ItemNumber)
    Catch ex As Exception
      Return False
    End Try

    Return True
  End Function

  Public Shared Function IsValidStationId(StationId As Byte) As Boolean
    If ((StationId < MinStationId) Or (StationId > MaxStationId)) Then
      Return False
    Else
      Return True
    End If
  End Function

  Public Shared Function IsValidPlantCode(PlantCode As Byte) As Boolean
    If ((PlantCode < MinPlantCode) Or (PlantCode > MaxPlantCode)) Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Hands this class's constants to the base class through overrides.
  ''' </summary>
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

  ''' <summary>
  ''' FilterValues is Byte-based, so only values above 7 can fail.
  ''' </summary>
  Protected Shared Sub ValidateFilterValue(FilterValue As FilterValues)
    If ((FilterValue < MinFilterValue) Or (FilterValue > MaxFilterValue)) Then
      Throw New EPCFieldInvalidException(EncodingScheme, "Filter",
          FilterValue, MinFilterValue, MaxFilterValue)
    End If
  End Sub

  ''' <summary>
  ''' An encoded value is valid exactly when DecodeItemNumber accepts it.
  ''' </summary>
  Protected Shared Function IsItemNumberValid(EncodedItemNumber As ULong) As Boolean
    Dim RetVal As Boolean = True

    Try
      DecodeItemNumber(EncodedItemNumber)
      RetVal = True
    Catch ex As Exception
      RetVal = False
    End Try

    Return RetVal
  End Function

  ''' <summary>
  ''' Produces the 42-bit item field: a 2-bit alpha code above a 40-bit number from NumericEncoder.
  ''' </summary>
  Protected Shared Function EncodeItemNumber(ItemNumber As String) As ULong
    Dim EncodedValue As ULong

    If (ItemNumber.Length < MinItemRefLength) Then
      Throw New EPCFieldInvalidException(EncodingScheme, "ItemNumber",
          ItemNumber, "value is too short")
    End If

    If (ItemNumber.Length > MaxItemRefLength) Then
      Throw New EPCFieldInvalidException(EncodingScheme, "ItemNumber",
          ItemNumber, "value is too long")
    End If

    Dim AlphaCode As Char = ItemNumber(0)

    Dim AlphaCodeValue As Byte = 4

    If AscW(AlphaCode) = 0 Then 'Null Char Check

      AlphaCodeValue = 4
    Else

      ' Only upper-case W, X, T and P are accepted; any other first character throws.
      Select Case AlphaCode
        Case "W"c 'W
          AlphaCodeValue = 0
        Case "X"c
          AlphaCodeValue = 1
        Case "T"c
          AlphaCodeValue = 2
        Case "P"c
          AlphaCodeValue = 3
        Case Else
          Throw New EPCFieldInvalidException(EncodingScheme, "ItemNumber",
              ItemNumber, "first prefix char is invalid")
      End Select
    End If

    ' Everything after the letter goes to NumericEncoder.
    Dim NumericPart As String = ItemNumber.Substring(1)

    If (NumericPart.Length > 6) Then
      If AscW(NumericPart(1)) = 0 Then
        Throw New EPCFieldInvalidException(EncodingScheme, "ItemNumber",
            ItemNumber, "value contains an invalid char")
      End If

      ' When the part after the letter is longer than six characters and its second character is
      ' "0", its first two characters become "W1", for example "10034567" becomes "W1034567".
      If NumericPart(1) = "0"c Then
        NumericPart = String.Concat("W1", NumericPart.Substring(2))
      End If
    End If

    ' Text that NumericEncoder cannot encode throws, as does a result above MaxItemNumericValue
    ' below.
    If Not NumericEncoder.TryEncode(NumericPart, EncodedValue) Then
      Throw New EPCFieldInvalidException(EncodingScheme, "ItemNumber",
          ItemNumber, "value could not be encoded")
    End If

    If (EncodedValue < MinItemNumericValue) Or
        (EncodedValue > MaxItemNumericValue) Then
      Throw New EPCFieldInvalidException(EncodingScheme, "ItemNumber",
            ItemNumber, MinItemNumericValue, MaxItemNumericValue)
    End If

    ' The alpha code goes above the 40 numeric bits, for example T (2) adds 2 << 40 =
    ' 2199023255552 to the encoded number.
    Return (CULng(AlphaCodeValue) << 40) Or EncodedValue
  End Function

  Protected Shared Function DecodeItemNumber(EncodedItemNumber As ULong) As String
    ' Values 4 to 15 in these bits fall to Case Else and throw.
    Dim AlphaCodeValue As Byte = CByte((EncodedItemNumber >> 40) And &HFUL)
    Dim AlphaCode As Char

    Select Case AlphaCodeValue
      Case 0 'W
        AlphaCode = "W"c
      Case 1
        AlphaCode = "X"c
      Case 2
        AlphaCode = "T"c
      Case 3
        AlphaCode = "P"c
      Case Else
        Throw New EPCFieldInvalidException(EncodingScheme, "ItemNumber",
            EncodedItemNumber, "bits 40-43 contain an invalid first prefix code (0 - 3)")
    End Select

    ' The low 40 bits hold the number, and a value above 999999999999 throws.
    Dim DecodedValue As ULong = EncodedItemNumber And &HFFFFFFFFFFUL
    If (DecodedValue < MinItemNumericValue) Or
        (DecodedValue > MaxItemNumericValue) Then
      Throw New EPCFieldInvalidException(EncodingScheme, "ItemNumber",
          EncodedItemNumber, "value is out of range")
    End If

    Dim ItemNumber As String

    ' Below ItemNumericValueMsbCutoff the number is padded to 11 digits, for example W with 1234
    ' gives "W00000001234"; at or above it the plain digits follow the letter.
    If (DecodedValue < ItemNumericValueMsbCutoff) Then
      ItemNumber = AlphaCode & DecodedValue.ToString("D11")
    Else
      ItemNumber = DecodedValue.ToString()
      If (ItemNumber(0) = "0"c) Then
        ItemNumber = String.Concat("W/11", ItemNumber.Substring(1))
      End If

      ItemNumber = AlphaCode & ItemNumber
    End If

    Return ItemNumber
  End Function

  Protected Shared Function IsShiftDateValid(EncodedShiftDate As UShort) As Boolean
    Dim RetVal As Boolean = True

    Try
      DecodeShiftDate(EncodedShiftDate)
      RetVal = True
    Catch ex As Exception
      RetVal = False
    End Try

    Return RetVal
  End Function

  ''' <summary>
  ''' Packs the year offset into bits 9 and up and the day of year into the low 9 bits; dates
  ''' outside 2008-01-01 to 2031-12-31 throw.
  ''' </summary>
  Protected Shared Function EncodeShiftDate(ShiftDate As DateTime) As UShort
    If ((ShiftDate < MinShiftDate) Or (MaxShiftDate < ShiftDate)) Then
      Throw New EPCFieldInvalidException(EncodingScheme, "ShiftDate",
          ShiftDate, MinShiftDate, MaxShiftDate)
    End If

    Dim Year As Integer = ShiftDate.Year
    Dim DayOfYear As Integer = ShiftDate.DayOfYear

    ' For example 2012-03-01 is day 31 + 29 + 1 = 61, and (12 << 9) Or 61 = 6144 + 61 = 6205.
    Return CUShort((((Year - 2000) << 9) Or (DayOfYear)))

  End Function

  Protected Shared Function DecodeShiftDate(EncodedShiftDate As UShort) As DateTime
    Dim YearValue As UShort = EncodedShiftDate >> 9
    ' &H7D0 is 2000, undoing the subtraction in EncodeShiftDate, so 6205 >> 9 = 12 gives 2012 and
    ' 6205 And &H1FF gives day 61.
    Dim FullYear As Integer = &H7D0 + YearValue

    Dim DayOfYear As Integer = EncodedShiftDate And &H1FF
    ' Rejects day 0 and a day number longer than its year, for example day 366 in 2009. Leap
    ' years such as 2012 allow 366.
    If (DayOfYear < 1 OrElse DayOfYear > CInt(IIf(DateTime.IsLeapYear(FullYear), 366, 365))) Then
      Throw New EPCFieldInvalidException(EncodingScheme, "ShiftDate",
        EncodedShiftDate, "day of year is out of range")
    End If

    ' Day 1 is January 1, so day n is n - 1 days after it, and day 61 of 2012 becomes March 1.
    Dim YearStart As New DateTime(FullYear, 1, 1)
    Dim RetDate As DateTime = YearStart.AddDays(DayOfYear - 1)

    ' Year offsets 0 to 7 decode to real dates but fall before 2008 and are rejected here.
    If ((RetDate.CompareTo(MinShiftDate) < 0) OrElse
        (RetDate.CompareTo(MaxShiftDate) > 0)) Then
      Throw New EPCFieldInvalidException(EncodingScheme, "ShiftDate",
          EncodedShiftDate, MinShiftDate, MaxShiftDate)
    End If

    Return RetDate
  End Function

End Class
