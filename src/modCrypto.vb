' Hashes and encrypts ASCII text, with Base64 as the text form of bytes. Each hash function runs
' one algorithm over the ASCII bytes of the value and returns the digest as Base64 or as raw
' bytes. Each encrypt and decrypt pair derives its key and IV from the SHA-512 digest of the
' password, cutting consecutive slices from its 64 bytes, and runs the value through a
' CryptoStream into a MemoryStream with zero padding. Decrypting needs the same password and the
' Base64 text the matching encrypt function returned. The file hash reads a file from disk instead
' of a string.
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Friend Module modCrypto

    ''' <summary>
    ''' Encoding.ASCII turns each character above 127 into '?', so values that differ only in such
    ''' characters give the same digest; SHA-1 yields 20 bytes, 28 Base64 characters.
    ''' </summary>
    Friend Function HashSHA1ToBase64String(ByVal Value As String) As String
        Dim sha As New SHA1Managed
        Dim byts() As Byte

        byts = Encoding.ASCII.GetBytes(Value)
        byts = sha.ComputeHash(byts)
        sha.Clear()
        Return Convert.ToBase64String(byts)
    End Function


    ''' <summary>
    ''' SHA-256 yields 32 bytes, which Base64 writes as 44 characters ending in one '='.
    ''' </summary>
    Friend Function HashSHA256ToBase64String(ByVal Value As String) As String
        Dim sha As New SHA256Managed
        Dim byts() As Byte

        byts = Encoding.ASCII.GetBytes(Value)
        byts = sha.ComputeHash(byts)
        sha.Clear()
        Return Convert.ToBase64String(byts)
    End Function

    ''' <summary>
    ''' SHA-384 yields 48 bytes, exactly 64 Base64 characters with no padding.
    ''' </summary>
    Friend Function HashSHA384ToBase64String(ByVal Value As String) As String
        Dim sha As New SHA384Managed
        Dim byts() As Byte

        byts = Encoding.ASCII.GetBytes(Value)
        byts = sha.ComputeHash(byts)
        sha.Clear()
        Return Convert.ToBase64String(byts)
    End Function

    ''' <summary>
    ''' SHA-512 yields 64 bytes, 88 Base64 characters ending in '=='.
    ''' </summary>
    Friend Function HashSHA512ToBase64String(ByVal Value As String) As String
        Dim sha As New SHA512Managed
        Dim byts() As Byte

        byts = Encoding.ASCII.GetBytes(Value)
        byts = sha.ComputeHash(byts)
        sha.Clear()
        Return Convert.ToBase64String(byts)
    End Function

    ''' <summary>
    ''' MD5 yields 16 bytes, 24 Base64 characters ending in '=='.
    ''' </summary>
    Friend Function HashMD5ToBase64String(ByVal Value As String) As String
        Dim md5Provider As New MD5CryptoServiceProvider
        Dim byts() As Byte

        byts = Encoding.ASCII.GetBytes(Value)
        byts = md5Provider.ComputeHash(byts)
        md5Provider.Clear()
        Return Convert.ToBase64String(byts)
    End Function

    ''' <summary>
    ''' Same digests as the Base64 functions above, returned as raw bytes.
    ''' </summary>
    Friend Function HashSHA1ToByteArray(ByVal Value As String) As Byte()
        Dim sha As New SHA1Managed
        Dim byts() As Byte

        byts = Encoding.ASCII.GetBytes(Value)
        byts = sha.ComputeHash(byts)
        sha.Clear()
        Return byts
    End Function

    Friend Function HashSHA256ToByteArray(ByVal Value As String) As Byte()
        Dim sha As New SHA256Managed
        Dim byts() As Byte

        byts = Encoding.ASCII.GetBytes(Value)
        byts = sha.ComputeHash(byts)
        sha.Clear()
        Return byts
    End Function

    Friend Function HashSHA384ToByteArray(ByVal Value As String) As Byte()
        Dim sha As New SHA384Managed
        Dim byts() As Byte

        byts = Encoding.ASCII.GetBytes(Value)
        byts = sha.ComputeHash(byts)
        sha.Clear()
        Return byts
    End Function

    ''' <summary>
    ''' Every cipher below slices its key and IV from this 64-byte digest, so changing the encoding
    ''' or algorithm here changes every derived key and leaves earlier ciphertext undecryptable.
    ''' </summary>
    Friend Function HashSHA512ToByteArray(ByVal Value As String) As Byte()
        Dim sha As New SHA512Managed
        Dim byts() As Byte

        byts = Encoding.ASCII.GetBytes(Value)
        byts = sha.ComputeHash(byts)
        sha.Clear()
        Return byts
    End Function

    Friend Function HashMD5ToByteArray(ByVal Value As String) As Byte()
        Dim md5Provider As New MD5CryptoServiceProvider
        Dim byts() As Byte

        byts = Encoding.ASCII.GetBytes(Value)
        byts = md5Provider.ComputeHash(byts)
        md5Provider.Clear()
        Return byts
    End Function

    ''' <summary>
    ''' Bytes 0 to 23 of the digest become the 24-byte Triple DES key and bytes 24 to 31 the 8-byte
    ''' IV; bytes 32 to 63 go unused. The same password always yields the same key and IV, so equal
    ''' values encrypt to equal text.
    ''' </summary>
    Friend Function EncryptTripleDESToBase64String(ByVal Value As String, ByVal Password As String) As String
        Dim memStrm As MemoryStream
        Dim cryptoStrm As CryptoStream

        Dim desProvider As New TripleDESCryptoServiceProvider
        Dim wholeKey As Byte() = HashSHA512ToByteArray(Password)

        Dim key(23) As Byte
        Dim IV(7) As Byte

        Dim i As Integer
        For i = 0 To 23
            key(i) = wholeKey(i)
        Next

        For i = 24 To 31
            IV(i - 24) = wholeKey(i)
        Next

        desProvider.Key = key
        desProvider.IV = IV
        ' Zero padding fills the last 8-byte block with zero bytes: a 5-character value becomes 8
        ' bytes, which Base64 writes as 12 characters.
        desProvider.Padding = PaddingMode.Zeros

        memStrm = New MemoryStream
        memStrm.SetLength(0)
        cryptoStrm = New CryptoStream(memStrm, desProvider.CreateEncryptor, CryptoStreamMode.Write)
        ' The ASCII bytes are built twice, once as data and once for the length; both calls give
        ' the same contents.
        cryptoStrm.Write(Encoding.ASCII.GetBytes(Value), 0, Encoding.ASCII.GetBytes(Value).Length)
        ' FlushFinalBlock pads and writes the last block; the MemoryStream lacks it until this
        ' runs.
        cryptoStrm.FlushFinalBlock()

        Dim result As String = Convert.ToBase64String(memStrm.ToArray)

        memStrm.Close()
        cryptoStrm.Clear()
        memStrm = Nothing
        cryptoStrm = Nothing
        wholeKey = Nothing
        key = Nothing
        IV = Nothing
        desProvider.Clear()
        desProvider = Nothing
        i = 0

        Return result
    End Function

    ''' <summary>
    ''' Needs the same password as EncryptTripleDESToBase64String so the same 24-byte key and 8-byte
    ''' IV are sliced; Value must decode to whole 8-byte blocks, as encryption produces.
    ''' </summary>
    Friend Function DecryptTripleDESFromBase64String(ByVal Value As String, ByVal Password As String) As String
        Dim memStrm As MemoryStream
        Dim cryptoStrm As CryptoStream

        Dim desProvider As New TripleDESCryptoServiceProvider
        Dim wholeKey As Byte() = HashSHA512ToByteArray(Password)

        Dim key(23) As Byte
        Dim IV(7) As Byte

        Dim i As Integer
        For i = 0 To 23
            key(i) = wholeKey(i)
        Next

        For i = 24 To 31
            IV(i - 24) = wholeKey(i)
        Next

        desProvider.Key = key
        desProvider.IV = IV
        ' Zero padding is not stripped on decryption, so a 5-character value returns as 8
        ' characters, the last 3 of them NUL.
        desProvider.Padding = PaddingMode.Zeros

        memStrm = New MemoryStream
        memStrm.SetLength(0)
        cryptoStrm = New CryptoStream(memStrm, desProvider.CreateDecryptor, CryptoStreamMode.Write)
        ' Convert.FromBase64String throws FormatException on text that is not Base64.
        cryptoStrm.Write(Convert.FromBase64String(Value), 0, Convert.FromBase64String(Value).Length)
        cryptoStrm.FlushFinalBlock()

        Dim result As String = Encoding.ASCII.GetString(memStrm.ToArray)

        memStrm.Close()
        cryptoStrm.Clear()
        memStrm = Nothing
        cryptoStrm = Nothing
        wholeKey = Nothing
        key = Nothing
        IV = Nothing
        desProvider.Clear()
        desProvider = Nothing
        i = 0

        Return result
    End Function

    ''' <summary>
    ''' Bytes 0 to 7 of the digest form the 8-byte DES key and bytes 8 to 15 the 8-byte IV, so DES
    ''' uses only the first 16 bytes.
    ''' </summary>
    Friend Function EncryptDESToBase64String(ByVal Value As String, ByVal Password As String) As String
        Dim memStrm As MemoryStream
        Dim cryptoStrm As CryptoStream

        Dim desProvider As New DESCryptoServiceProvider
        Dim wholeKey As Byte() = HashSHA512ToByteArray(Password)

        Dim key(7) As Byte
        Dim IV(7) As Byte

        Dim i As Integer
        For i = 0 To 7
            key(i) = wholeKey(i)
        Next

        For i = 8 To 15
            IV(i - 8) = wholeKey(i)
        Next

        desProvider.Key = key
        desProvider.IV = IV
        desProvider.Padding = PaddingMode.Zeros

        memStrm = New MemoryStream
        memStrm.SetLength(0)
        cryptoStrm = New CryptoStream(memStrm, desProvider.CreateEncryptor, CryptoStreamMode.Write)
        cryptoStrm.Write(Encoding.ASCII.GetBytes(Value), 0, Encoding.ASCII.GetBytes(Value).Length)
        cryptoStrm.FlushFinalBlock()

        Dim result As String = Convert.ToBase64String(memStrm.ToArray)

        memStrm.Close()
        cryptoStrm.Clear()
        memStrm = Nothing
        cryptoStrm = Nothing
        wholeKey = Nothing
        key = Nothing
        IV = Nothing
        desProvider.Clear()
        desProvider = Nothing
        i = 0

        Return result
    End Function

    ''' <summary>
    ''' Slices the same key and IV as EncryptDESToBase64String; as with Triple DES, the zero padding
    ''' stays on the result as trailing NUL characters.
    ''' </summary>
    Friend Function DecryptDESFromBase64String(ByVal Value As String, ByVal Password As String) As String
        Dim memStrm As MemoryStream
        Dim cryptoStrm As CryptoStream

        Dim desProvider As New DESCryptoServiceProvider
        Dim wholeKey As Byte() = HashSHA512ToByteArray(Password)

        Dim key(7) As Byte
        Dim IV(7) As Byte

        Dim i As Integer
        For i = 0 To 7
            key(i) = wholeKey(i)
        Next

        For i = 8 To 15
            IV(i - 8) = wholeKey(i)
        Next

        desProvider.Key = key
        desProvider.IV = IV
        desProvider.Padding = PaddingMode.Zeros

        memStrm = New MemoryStream
        memStrm.SetLength(0)
        cryptoStrm = New CryptoStream(memStrm, desProvider.CreateDecryptor, CryptoStreamMode.Write)
        cryptoStrm.Write(Convert.FromBase64String(Value), 0, Convert.FromBase64String(Value).Length)
        cryptoStrm.FlushFinalBlock()

        Dim result As String = Encoding.ASCII.GetString(memStrm.ToArray)

        memStrm.Close()
        cryptoStrm.Clear()
        memStrm = Nothing
        cryptoStrm = Nothing
        wholeKey = Nothing
        key = Nothing
        IV = Nothing
        desProvider.Clear()
        desProvider = Nothing
        i = 0

        Return result
    End Function

    ''' <summary>
    ''' Bytes 0 to 15 give a 16-byte RC2 key and bytes 16 to 23 the 8-byte IV; RC2 works in 8-byte
    ''' blocks, so a 5-character value again pads to 8 bytes.
    ''' </summary>
    Friend Function EncryptRC2ToBase64String(ByVal Value As String, ByVal Password As String) As String
        Dim memStrm As MemoryStream
        Dim cryptoStrm As CryptoStream

        Dim rc2Provider As New RC2CryptoServiceProvider
        Dim wholeKey As Byte() = HashSHA512ToByteArray(Password)

        Dim key(15) As Byte
        Dim IV(7) As Byte

        Dim i As Integer
        For i = 0 To 15
            key(i) = wholeKey(i)
        Next

        For i = 16 To 23
            IV(i - 16) = wholeKey(i)
        Next

        rc2Provider.Key = key
        rc2Provider.IV = IV
        rc2Provider.Padding = PaddingMode.Zeros

        memStrm = New MemoryStream
        memStrm.SetLength(0)
        cryptoStrm = New CryptoStream(memStrm, rc2Provider.CreateEncryptor, CryptoStreamMode.Write)
        cryptoStrm.Write(Encoding.ASCII.GetBytes(Value), 0, Encoding.ASCII.GetBytes(Value).Length)
        cryptoStrm.FlushFinalBlock()

        Dim result As String = Convert.ToBase64String(memStrm.ToArray)

        memStrm.Close()
        cryptoStrm.Clear()
        memStrm = Nothing
        cryptoStrm = Nothing
        wholeKey = Nothing
        key = Nothing
        IV = Nothing
        rc2Provider.Clear()
        rc2Provider = Nothing
        i = 0

        Return result
    End Function

    ''' <summary>
    ''' Slices the same 16-byte key and 8-byte IV as EncryptRC2ToBase64String, so both must receive
    ''' the same password.
    ''' </summary>
    Friend Function DecryptRC2FromBase64String(ByVal Value As String, ByVal Password As String) As String
        Dim memStrm As MemoryStream
        Dim cryptoStrm As CryptoStream

        Dim rc2Provider As New RC2CryptoServiceProvider
        Dim wholeKey As Byte() = HashSHA512ToByteArray(Password)

        Dim key(15) As Byte
        Dim IV(7) As Byte

        Dim i As Integer
        For i = 0 To 15
            key(i) = wholeKey(i)
        Next

        For i = 16 To 23
            IV(i - 16) = wholeKey(i)
        Next

        rc2Provider.Key = key
        rc2Provider.IV = IV
        rc2Provider.Padding = PaddingMode.Zeros

        memStrm = New MemoryStream
        memStrm.SetLength(0)
        cryptoStrm = New CryptoStream(memStrm, rc2Provider.CreateDecryptor, CryptoStreamMode.Write)
        cryptoStrm.Write(Convert.FromBase64String(Value), 0, Convert.FromBase64String(Value).Length)
        cryptoStrm.FlushFinalBlock()

        Dim result As String = Encoding.ASCII.GetString(memStrm.ToArray)

        memStrm.Close()
        cryptoStrm.Clear()
        memStrm = Nothing
        cryptoStrm = Nothing
        wholeKey = Nothing
        key = Nothing
        IV = Nothing
        rc2Provider.Clear()
        rc2Provider = Nothing
        i = 0

        Return result
    End Function

    ''' <summary>
    ''' Bytes 0 to 31 give a 32-byte key and bytes 32 to 47 a 16-byte IV, matching 16-byte blocks: a
    ''' 20-character value pads to 32 bytes, 44 Base64 characters.
    ''' </summary>
    Friend Function EncryptRijndaelToBase64String(ByVal Value As String, ByVal Password As String) As String
        Dim memStrm As MemoryStream
        Dim cryptoStrm As CryptoStream

        Dim rijProvider As New RijndaelManaged
        Dim wholeKey As Byte() = HashSHA512ToByteArray(Password)

        Dim key(31) As Byte
        Dim IV(15) As Byte

        Dim i As Integer
        For i = 0 To 31
            key(i) = wholeKey(i)
        Next

        For i = 32 To 47
            IV(i - 32) = wholeKey(i)
        Next

        rijProvider.Key = key
        rijProvider.IV = IV
        rijProvider.Padding = PaddingMode.Zeros

        memStrm = New MemoryStream
        memStrm.SetLength(0)
        cryptoStrm = New CryptoStream(memStrm, rijProvider.CreateEncryptor, CryptoStreamMode.Write)
        cryptoStrm.Write(Encoding.ASCII.GetBytes(Value), 0, Encoding.ASCII.GetBytes(Value).Length)
        cryptoStrm.FlushFinalBlock()

        Dim result As String = Convert.ToBase64String(memStrm.ToArray)

        memStrm.Close()
        cryptoStrm.Clear()
        memStrm = Nothing
        cryptoStrm = Nothing
        wholeKey = Nothing
        key = Nothing
        IV = Nothing
        rijProvider.Clear()
        rijProvider = Nothing
        i = 0

        Return result
    End Function

    ''' <summary>
    ''' Uses the same key and IV slices as EncryptRijndaelToBase64String; Value must decode to whole
    ''' 16-byte blocks, and the zero padding stays as trailing NUL characters.
    ''' </summary>
    Friend Function DecryptRijndaelFromBase64String(ByVal Value As String, ByVal Password As String) As String
        Dim memStrm As MemoryStream
        Dim cryptoStrm As CryptoStream

        Dim rijProvider As New RijndaelManaged
        Dim wholeKey As Byte() = HashSHA512ToByteArray(Password)

        Dim key(31) As Byte
        Dim IV(15) As Byte

        Dim i As Integer
        For i = 0 To 31
            key(i) = wholeKey(i)
        Next

        For i = 32 To 47
            IV(i - 32) = wholeKey(i)
        Next

        rijProvider.Key = key
        rijProvider.IV = IV
        rijProvider.Padding = PaddingMode.Zeros

        memStrm = New MemoryStream
        memStrm.SetLength(0)
        cryptoStrm = New CryptoStream(memStrm, rijProvider.CreateDecryptor, CryptoStreamMode.Write)
        cryptoStrm.Write(Convert.FromBase64String(Value), 0, Convert.FromBase64String(Value).Length)
        cryptoStrm.FlushFinalBlock()

        ' A wrong password raises no error here, as zero padding is never checked; it yields other
        ' bytes, and any above 127 read as '?'.
        Dim result As String = Encoding.ASCII.GetString(memStrm.ToArray)

        memStrm.Close()
        cryptoStrm.Clear()
        memStrm = Nothing
        cryptoStrm = Nothing
        wholeKey = Nothing
        key = Nothing
        IV = Nothing
        rijProvider.Clear()
        rijProvider = Nothing
        i = 0

        Return result
    End Function

    ''' <summary>
    ''' Throws FormatException on text that is not Base64.
    ''' </summary>
    Friend Function ConvertBase64StringToBytes(ByVal Value As String) As Byte()
        Return Convert.FromBase64String(Value)
    End Function

    Friend Function ConvertBytesToBase64String(ByVal Value As Byte()) As String
        Return Convert.ToBase64String(Value)
    End Function

    ''' <summary>
    ''' Hashes the file's bytes as they stand rather than text; a missing file returns an empty
    ''' string instead of a digest, which differs from any 88-character result.
    ''' </summary>
    Friend Function HashSHA512FileToBase64String(ByVal file As String) As String
        Dim sha As New SHA512Managed
        Dim byts() As Byte
        Dim filStrm As FileStream

        If Not System.IO.File.Exists(file) Then
            Return ""
        End If

        ' ComputeHash reads the stream in pieces, so a large file is never loaded whole into
        ' memory.
        filStrm = New FileStream(file, FileMode.Open, FileAccess.Read)
        byts = sha.ComputeHash(filStrm)
        filStrm.Close()

        sha.Clear()

        Return Convert.ToBase64String(byts)
    End Function
End Module
