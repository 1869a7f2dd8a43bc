' EPCglobal pieces the tag classes of this project build on: the tag base, its field exception
' and the word positions of a reader's tag data.

Namespace Global.RenleTro.RFID.EPCglobal.TDS

  ''' <summary>
  ''' Base of every tag encoding.
  ''' </summary>
  <CLSCompliant(False)> _
  Public MustInherit Class EPCEncoding

    ''' <summary>
    ''' EPC Gen2 PC word: bits 15-11 give the EPC length in 16-bit words, bit 10 is UMI, bit 9 is
    ''' XI (XPC_W1 present), bit 8 is the toggle (0 = EPCglobal, 1 = ISO AFI) and bits 7-0 hold the
    ''' attribute bits or the AFI.
    ''' </summary>
    Protected Const Gen2PCLengthShift As Integer = 11

    ''' <summary>
    ''' True when the PC's length bits say 6 EPC words, the only length a 96-bit tag can have; the
    ''' standard leaves the other PC bits free.
    ''' </summary>
    Public Shared Function IsValidGen2PC(Gen2PC As UShort) As Boolean
      Return (Gen2PC >> Gen2PCLengthShift) = LLRP.TagData.MemoryMap.EpcWordCount
    End Function

    ''' <summary>
    ''' The tag as an EPC Tag Data Standard raw URI.
    ''' </summary>
    Public MustOverride Function GetRawURI() As String

  End Class

  ''' <summary>
  ''' A field value, bit range or encoding that a tag scheme refuses.
  ''' </summary>
  Public Class EPCFieldInvalidException
    Inherits Exception

    Public Sub New(Scheme As String, Encoding As String)
      MyBase.New(String.Format("{0}: '{1}' is not a valid encoding", Scheme, Encoding))
    End Sub

    Public Sub New(Scheme As String, Field As String, Value As Object)
      MyBase.New(String.Format("{0} {1}: '{2}' is invalid", Scheme, Field, Value))
    End Sub

    Public Sub New(Scheme As String, Field As String, Value As Object, Reason As String)
      MyBase.New(String.Format("{0} {1}: '{2}': {3}", Scheme, Field, Value, Reason))
    End Sub

    Public Sub New(Scheme As String, Field As String, Value As Object, Min As Object, Max As Object)
      MyBase.New(String.Format("{0} {1}: '{2}' is outside {3} to {4}", Scheme, Field, Value, Min, Max))
    End Sub

  End Class

End Namespace

Namespace Global.RenleTro.RFID.EPCglobal.LLRP.TagData

  ''' <summary>
  ''' Word positions in a Gen2 EPC memory bank: word 0 StoredCRC, word 1 the PC, the EPC from word
  ''' 2 on (6 words for a 96-bit EPC).
  ''' </summary>
  Public NotInheritable Class MemoryMap
    Public Const CtrlEpcWordsIndex As Integer = 1
    Public Const EpcStartIndex As Integer = 2
    Public Const EpcWordCount As Integer = 6
  End Class

End Namespace
