' Stand-in for the few members of ThingMagic's Mercury API that M5eControl calls to work an M5e
' RFID reader module. The reader URI is tmr:///<path>; instead of a serial device the path names a
' text file a person edits, listing the tags now in the field, one per line:
'   PPPP EEEEEEEEEEEEEEEEEEEEEEEE [antenna]   (Gen2 PC word hex, EPC hex, antenna number, default 1)
' Blank lines and lines starting with # are ignored; a malformed line is skipped.
Imports System.Globalization
Imports System.IO
Imports System.Threading

''' <summary>A reader whose field is the tag list file named by its URI.</summary>
Public Class Reader

    Private ReadOnly _path As String
    Private ReadOnly _params As New Dictionary(Of String, Object)
    Private _connected As Boolean

    Protected Sub New(ByVal path As String)
        _path = path
    End Sub

    Public Shared Function Create(ByVal uri As String) As Reader
        If Not uri.StartsWith("tmr://", StringComparison.OrdinalIgnoreCase) Then Throw New ReaderException("Unsupported reader URI: " & uri)
        Return New Reader(uri.Substring(6))
    End Function

    Public Sub Connect()
        If Not File.Exists(_path) Then Throw New ReaderException("No reader at " & _path)
        _connected = True
    End Sub

    Public Sub ParamSet(ByVal key As String, ByVal value As Object)
        _params(key) = value
    End Sub

    ''' <summary>The tags listed in the file now, limited to "/reader/antenna/portList" when that is set.</summary>
    Public Function Read(ByVal timeout As Integer) As TagReadData()
        Thread.Sleep(Math.Max(0, Math.Min(timeout, 100)))
        If Not _connected OrElse Not File.Exists(_path) Then Throw New ReaderException("Reader at " & _path & " is not connected")
        Dim ports As Integer() = Nothing
        If _params.ContainsKey("/reader/antenna/portList") Then ports = TryCast(_params("/reader/antenna/portList"), Integer())
        Dim tags As New List(Of TagReadData)
        For Each line As String In File.ReadAllLines(_path)
            Dim parts() As String = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If parts.Length < 2 OrElse parts.Length > 3 OrElse parts(0).StartsWith("#") Then Continue For
            Dim pc() As Byte = ParseHex(parts(0)), epc() As Byte = ParseHex(parts(1))
            Dim antenna As Integer = 1
            If pc Is Nothing OrElse pc.Length <> 2 OrElse epc Is Nothing OrElse epc.Length = 0 Then Continue For
            If parts.Length = 3 AndAlso Not Integer.TryParse(parts(2), antenna) Then Continue For
            If ports Is Nothing OrElse ports.Contains(antenna) Then tags.Add(New TagReadData(New TagData(epc, pc), antenna))
        Next
        Return tags.ToArray()
    End Function

    Public Sub Destroy()
        _connected = False
    End Sub

    Private Shared Function ParseHex(ByVal text As String) As Byte()
        If text.Length Mod 2 <> 0 Then Return Nothing
        Dim bytes(text.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            If Not Byte.TryParse(text.Substring(i * 2, 2), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, bytes(i)) Then Return Nothing
        Next
        Return bytes
    End Function

End Class

''' <summary>One sighting of a tag: the tag and the antenna that saw it.</summary>
Public Class TagReadData

    Friend Sub New(ByVal tag As TagData, ByVal antenna As Integer)
        Me.Tag = tag
        Me.Antenna = antenna
    End Sub

    Public ReadOnly Property Tag As TagData
    Public ReadOnly Property Antenna As Integer

    Public ReadOnly Property EpcString As String
        Get
            Return BitConverter.ToString(Tag.EpcBytes).Replace("-", "")
        End Get
    End Property

End Class

''' <summary>A Gen2 tag's EPC and PC word.</summary>
Public Class TagData

    Friend Sub New(ByVal epc As Byte(), ByVal pc As Byte())
        EpcBytes = epc
        PcBytes = pc
    End Sub

    Public ReadOnly Property EpcBytes As Byte()
    Public ReadOnly Property PcBytes As Byte()

End Class

''' <summary>Thrown when the reader cannot be connected or read.</summary>
Public Class ReaderException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

End Class
