''' <summary>
''' Holds a plain item record and a module of string-hashing helpers that all follow one pattern.
''' Each helper turns its input string into ASCII bytes, runs those bytes through a single .NET hash
''' or HMAC class, and returns the digest as a Base64 string. The HMAC variants take a second
''' string, also ASCII-encoded, and use it as the key, so the same text with a different salt gives
''' a different result. The functions keep no state between calls and can be called in any order.
''' </summary>
Public Class ItemRecord
    Public ItemNumber As String
    Public Description As String
    Public Dimensions As String
    ''' <summary>
    ''' Declared as a Byte, so it can only hold values 0 through 255.
    ''' </summary>
    Public ProcessCode As Byte
End Class

Module Security
    ''' <summary>
    ''' The same text always gives the same value, so stored results can be compared by plain string
    ''' equality. The 16-byte MD5 digest becomes a 24-character Base64 string ending in '=='.
    ''' </summary>
    Public Function EncryptStringMD5(ByVal PlainTextString As String) As String
        Dim Encoder As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
        ' ASCIIEncoding writes '?' for any character above 127, so strings that differ only in
        ' such characters hash the same. A Nothing input throws ArgumentNullException here.
        Dim ByteSource As Byte() = Encoder.GetBytes(PlainTextString)
        Dim CryptoPro As System.Security.Cryptography.MD5CryptoServiceProvider = New System.Security.Cryptography.MD5CryptoServiceProvider()
        Dim ByteHash As Byte() = CryptoPro.ComputeHash(ByteSource)

        Return Convert.ToBase64String(ByteHash)
    End Function
    Public Function EncryptStringHMACMD5(ByVal PlainTextString As String, ByVal Salt As String) As String
        Dim Encoder As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
        Dim ByteSource As Byte() = Encoder.GetBytes(PlainTextString)
        ' The salt's ASCII bytes become the HMAC key, so changing either the salt or the text
        ' changes the output. The 16-byte result encodes to 24 Base64 characters.
        Dim CryptoPro As System.Security.Cryptography.HMACMD5 = New System.Security.Cryptography.HMACMD5(Encoder.GetBytes(Salt))
        Dim ByteHash As Byte() = CryptoPro.ComputeHash(ByteSource)

        Return Convert.ToBase64String(ByteHash)
    End Function
    Public Function EncryptStringHMACSHA1(ByVal PlainTextString As String, ByVal Salt As String) As String
        Dim Encoder As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
        Dim ByteSource As Byte() = Encoder.GetBytes(PlainTextString)
        ' HMAC-SHA1 yields 20 bytes, which Base64 turns into 28 characters with one '=' of
        ' padding.
        Dim CryptoPro As System.Security.Cryptography.HMACSHA1 = New System.Security.Cryptography.HMACSHA1(Encoder.GetBytes(Salt))
        Dim ByteHash As Byte() = CryptoPro.ComputeHash(ByteSource)

        Return Convert.ToBase64String(ByteHash)
    End Function
    Public Function EncryptStringHMACSHA256(ByVal PlainTextString As String, ByVal Salt As String) As String
        Dim Encoder As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
        Dim ByteSource As Byte() = Encoder.GetBytes(PlainTextString)
        ' The 32-byte result is not a multiple of 3, so the 44-character Base64 string ends in one
        ' '='.
        Dim CryptoPro As System.Security.Cryptography.HMACSHA256 = New System.Security.Cryptography.HMACSHA256(Encoder.GetBytes(Salt))
        Dim ByteHash As Byte() = CryptoPro.ComputeHash(ByteSource)

        Return Convert.ToBase64String(ByteHash)
    End Function
    Public Function EncryptStringHMACSHA384(ByVal PlainTextString As String, ByVal Salt As String) As String
        Dim Encoder As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
        Dim ByteSource As Byte() = Encoder.GetBytes(PlainTextString)
        ' The 48 bytes split evenly into 3-byte groups, giving exactly 64 Base64 characters with
        ' no padding.
        Dim CryptoPro As System.Security.Cryptography.HMACSHA384 = New System.Security.Cryptography.HMACSHA384(Encoder.GetBytes(Salt))
        Dim ByteHash As Byte() = CryptoPro.ComputeHash(ByteSource)

        Return Convert.ToBase64String(ByteHash)
    End Function
    Public Function EncryptStringHMACSHA512(ByVal PlainTextString As String, ByVal Salt As String) As String
        Dim Encoder As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
        Dim ByteSource As Byte() = Encoder.GetBytes(PlainTextString)
        ' The 64-byte result encodes to 88 Base64 characters ending in '=='.
        Dim CryptoPro As System.Security.Cryptography.HMACSHA512 = New System.Security.Cryptography.HMACSHA512(Encoder.GetBytes(Salt))
        Dim ByteHash As Byte() = CryptoPro.ComputeHash(ByteSource)

        Return Convert.ToBase64String(ByteHash)
    End Function
    Public Function EncryptStringHMACRIPEMD160(ByVal PlainTextString As String, ByVal Salt As String) As String
        Dim Encoder As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
        Dim ByteSource As Byte() = Encoder.GetBytes(PlainTextString)
        ' The RIPEMD-160 HMAC gives 20 bytes, so its output has the same 28-character length as
        ' the HMAC-SHA1 helper's but different content.
        Dim CryptoPro As System.Security.Cryptography.HMACRIPEMD160 = New System.Security.Cryptography.HMACRIPEMD160(Encoder.GetBytes(Salt))
        Dim ByteHash As Byte() = CryptoPro.ComputeHash(ByteSource)

        Return Convert.ToBase64String(ByteHash)
    End Function
    Public Function EncryptStringSHA1(ByVal PlainTextString As String) As String
        Dim Encoder As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
        Dim ByteSource As Byte() = Encoder.GetBytes(PlainTextString)
        ' This hash is unkeyed, so any caller hashing the same text gets the same string. The 20
        ' bytes become 28 characters.
        Dim CryptoPro As System.Security.Cryptography.SHA1CryptoServiceProvider = New System.Security.Cryptography.SHA1CryptoServiceProvider()
        Dim ByteHash As Byte() = CryptoPro.ComputeHash(ByteSource)

        Return Convert.ToBase64String(ByteHash)
    End Function
    Public Function EncryptStringSHA256(ByVal PlainTextString As String) As String
        Dim Encoder As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
        Dim ByteSource As Byte() = Encoder.GetBytes(PlainTextString)
        ' Returns 44 characters, the same length as the HMAC-SHA256 helper, so length alone does
        ' not show which helper produced a stored value.
        Dim CryptoPro As System.Security.Cryptography.SHA256CryptoServiceProvider = New System.Security.Cryptography.SHA256CryptoServiceProvider()
        Dim ByteHash As Byte() = CryptoPro.ComputeHash(ByteSource)

        Return Convert.ToBase64String(ByteHash)
    End Function
    Public Function EncryptStringSHA384(ByVal PlainTextString As String) As String
        Dim Encoder As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
        Dim ByteSource As Byte() = Encoder.GetBytes(PlainTextString)
        ' The unkeyed SHA-384 digest is 48 bytes, which encode to 64 Base64 characters with no '='
        ' padding.
        Dim CryptoPro As System.Security.Cryptography.SHA384CryptoServiceProvider = New System.Security.Cryptography.SHA384CryptoServiceProvider()
        Dim ByteHash As Byte() = CryptoPro.ComputeHash(ByteSource)

        Return Convert.ToBase64String(ByteHash)
    End Function
    Public Function EncryptStringSHA512(ByVal PlainTextString As String) As String
        Dim Encoder As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
        Dim ByteSource As Byte() = Encoder.GetBytes(PlainTextString)
        ' This is the largest digest in the module: 64 bytes, which encode to 88 Base64
        ' characters.
        Dim CryptoPro As System.Security.Cryptography.SHA512CryptoServiceProvider = New System.Security.Cryptography.SHA512CryptoServiceProvider()
        Dim ByteHash As Byte() = CryptoPro.ComputeHash(ByteSource)

        Return Convert.ToBase64String(ByteHash)
    End Function
End Module
