Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Password encryption of bytes and files. The output is a 16-byte salt followed by the
''' ciphertext; key and IV come from the password and the salt (PBKDF2).
''' </summary>
Public Class cls_Crypt

    ''' <summary>
    ''' Selects the cipher in CreateCipher: RIJNDAEL gives RijndaelManaged, and any other value
    ''' gives AesManaged.
    ''' </summary>
    Public Enum ALGO
        P_CAOI_Crypt_AES
        RIJNDAEL
    End Enum

    ''' <summary>
    ''' Encode writes this many salt bytes in front of the ciphertext, and Decode reads the same
    ''' number back, so both must use the same length.
    ''' </summary>
    Private Const c_SaltLength As Integer = 16

    ''' <summary>
    ''' ToArray is read inside the Using, after the private Encode has flushed the final block into
    ''' TheOut.
    ''' </summary>
    Public Sub Encode(ByVal TheInput() As Byte, ByRef TheOutput() As Byte, ByVal ThePassword As String, ByVal TheAlgo As ALGO, ByVal TheBufferSize As Integer)
        Using TheIn As New MemoryStream(TheInput), TheOut As New MemoryStream
            Encode(TheIn, TheOut, ThePassword, TheAlgo, TheBufferSize)
            TheOutput = TheOut.ToArray
        End Using
    End Sub

    Public Sub Decode(ByVal TheInput() As Byte, ByRef TheOutput() As Byte, ByVal ThePassword As String, ByVal TheAlgo As ALGO, ByVal TheBufferSize As Integer)
        Using TheIn As New MemoryStream(TheInput), TheOut As New MemoryStream
            Decode(TheIn, TheOut, ThePassword, TheAlgo, TheBufferSize)
            TheOutput = TheOut.ToArray
        End Using
    End Sub

    ''' <summary>
    ''' FileMode.Create empties an existing output file before decoding starts. A wrong password can
    ''' therefore leave it partly written or empty.
    ''' </summary>
    Public Sub Decode(ByVal TheInFile As String, ByVal TheOutFile As String, ByVal ThePassword As String, ByVal TheAlgo As ALGO, ByVal TheBufferSize As Integer)
        Using TheIn As New FileStream(TheInFile, FileMode.Open, FileAccess.Read), TheOut As New FileStream(TheOutFile, FileMode.Create, FileAccess.Write)
            Decode(TheIn, TheOut, ThePassword, TheAlgo, TheBufferSize)
        End Using
    End Sub

    Private Sub Encode(ByVal TheIn As Stream, ByVal TheOut As Stream, ByVal ThePassword As String, ByVal TheAlgo As ALGO, ByVal TheBufferSize As Integer)
        ' A fresh random salt on each call means the same input and password give a different key,
        ' IV and output each time.
        Dim TheSalt(c_SaltLength - 1) As Byte
        Using TheRandom As New RNGCryptoServiceProvider
            TheRandom.GetBytes(TheSalt)
        End Using
        ' The salt is written unencrypted before the CryptoStream wraps TheOut, because Decode
        ' needs it to derive the same key and IV.
        TheOut.Write(TheSalt, 0, TheSalt.Length)
        Using TheCipher As SymmetricAlgorithm = CreateCipher(ThePassword, TheSalt, TheAlgo),
              TheCryptStream As New CryptoStream(TheOut, TheCipher.CreateEncryptor, CryptoStreamMode.Write)
            CopyStream(TheIn, TheCryptStream, TheBufferSize)
            ' FlushFinalBlock writes the last padded block. Without it the tail of the data would
            ' be missing and decoding would fail.
            TheCryptStream.FlushFinalBlock()
        End Using
    End Sub

    Private Sub Decode(ByVal TheIn As Stream, ByVal TheOut As Stream, ByVal ThePassword As String, ByVal TheAlgo As ALGO, ByVal TheBufferSize As Integer)
        Dim TheSalt(c_SaltLength - 1) As Byte
        ' Input shorter than the salt, for example an empty array, gets this exception instead of
        ' a cipher created from a partial salt.
        If TheIn.Read(TheSalt, 0, c_SaltLength) <> c_SaltLength Then
            Throw New CryptographicException("Die verschlüsselten Daten sind zu kurz.")
        End If
        Using TheCipher As SymmetricAlgorithm = CreateCipher(ThePassword, TheSalt, TheAlgo),
              TheCryptStream As New CryptoStream(TheIn, TheCipher.CreateDecryptor, CryptoStreamMode.Read)
            CopyStream(TheCryptStream, TheOut, TheBufferSize)
        End Using
    End Sub

    ''' <summary>
    ''' Key and IV both depend only on password and salt. The same password with a different salt
    ''' therefore gives different keys.
    ''' </summary>
    Private Function CreateCipher(ByVal ThePassword As String, ByVal TheSalt() As Byte, ByVal TheAlgo As ALGO) As SymmetricAlgorithm
        Dim TheCipher As SymmetricAlgorithm
        If TheAlgo = ALGO.RIJNDAEL Then
            TheCipher = New RijndaelManaged
        Else
            TheCipher = New AesManaged
        End If
        ' PBKDF2 with 10000 iterations. Each GetBytes call continues the same derived byte
        ' sequence.
        Using TheKeyBytes As New Rfc2898DeriveBytes(ThePassword, TheSalt, 10000)
            ' The first 32 bytes become the key (256 bits) and the next 16 become the IV. Encode
            ' and Decode share this order, so existing data decodes only if it stays the same.
            TheCipher.Key = TheKeyBytes.GetBytes(32)
            TheCipher.IV = TheKeyBytes.GetBytes(16)
        End Using
        Return TheCipher
    End Function

    Private Sub CopyStream(ByVal TheIn As Stream, ByVal TheOut As Stream, ByVal TheBufferSize As Integer)
        ' The buffer has at least 16 bytes. A TheBufferSize of 0 or less gives 16, and 4096 gives
        ' 4096.
        Dim TheBuffer(Math.Max(TheBufferSize, 16) - 1) As Byte
        Dim TheCount As Integer = TheIn.Read(TheBuffer, 0, TheBuffer.Length)
        ' Read returns 0 only at the end of the stream, so short reads in between are written out
        ' and the loop goes on.
        While TheCount > 0
            TheOut.Write(TheBuffer, 0, TheCount)
            TheCount = TheIn.Read(TheBuffer, 0, TheBuffer.Length)
        End While
    End Sub
End Class
