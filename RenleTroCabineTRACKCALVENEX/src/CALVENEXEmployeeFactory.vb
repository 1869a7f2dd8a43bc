' Lets the TDS non-EPC tag factory recognise and build CALVENEX employee tags, by AFI, by URI
' prefix, from a Gen2 PC word plus EPC words, or from a URI. One shared instance exists, and
' Register must run before the NonEPCTagFactory can use it.
#Region "Imports"

Imports System.ComponentModel
Imports RenleTro.RFID.EPCglobal

Imports RenleTro
Imports RenleTro.RFID.EPCglobal.TDS


#End Region

Public Class CALVENEXEmployeeFactory
    Inherits TDS.NonEPCTagSubFactory


#Region "Singleton Implementation"
    ''' <summary>
    ''' Created when the class is first used; the protected constructor keeps outside code from
    ''' making more instances.
    ''' </summary>
    Protected Shared mInstance As New CALVENEXEmployeeFactory
    Protected Sub New()
    End Sub

    Public Shared ReadOnly Property Instance As CALVENEXEmployeeFactory
        Get
            Return mInstance
        End Get
    End Property
#End Region


    Public Shared Sub Register()
        TDS.NonEPCTagFactory.RegisterSubFactory(mInstance)
    End Sub

    Public Overrides Function IsValidAFI(ByVal AFI As Byte) As Boolean
        Select AFI
            ' The employee AFI is accepted only while USE_EMPLOYEE_ID_AS_TAG_ID is True, and every
            ' other AFI is rejected.
            Case CALVENEX.CALVENEXConstants.EMPLOYEE_AFI
                Return CALVENEX.CALVENEXConstants.USE_EMPLOYEE_ID_AS_TAG_ID
            Case Else
                Return False
        End Select
    End Function


    Public Overrides Function IsValidTagEncoding(Uri As String) As Boolean
        ' Case-sensitive prefix match; a Nothing Uri throws rather than returning False.
        Return (Uri.StartsWith(CALVENEX.CALVENEXConstants.TAG_CLASS))
    End Function

    Public Overloads Overrides Function Create(ByVal Gen2PC As UShort, ByVal EPCData() As UShort) As TDS.NonEPCTag
        Return MyBase.Create(CALVENEX.CALVENEXConstants.EMPLOYEE_AFI, Gen2PC, EPCData)
    End Function

    Public Overloads Overrides Function Create(ByVal NumBits As Integer, ByVal Gen2PC As UShort, ByVal EPCData() As UShort) As TDS.NonEPCTag
        ' NumBits is ignored, and Nothing comes back when either the PC check or the IsValid check
        ' fails.
        If Not CALVENEX.CALVENEXEmployee.IsValidGen2PC(Gen2PC) Then Return Nothing
        Dim tbuf As CALVENEX.CALVENEXEmployee = CALVENEX.CALVENEXEmployee.Create(Gen2PC, EPCData)
        If Not CALVENEXEmployee.IsValid(tbuf) Then tbuf = Nothing
        Return tbuf
    End Function

    Public Overrides Function ParseTagEncodingUri(ByVal Uri As String) As TDS.NonEPCTag
        Return CALVENEX.CALVENEXEmployee.Create(Uri)
    End Function

End Class
