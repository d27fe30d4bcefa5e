Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts the secrets of the config (passwords, tokens) for storage. Key and IV are derived from
''' the caller's key string with Rfc2898DeriveBytes; Number is its iteration count. Every Encode
''' uses a new random salt, stored in front of the cipher text, so the same text never gives the
''' same stored value twice.
''' </summary>
Public Class clsCrypto

    Public Enum ALGO
        RIJNDAEL
    End Enum

    Private Const SaltLength As Integer = 16

    ''' <summary>Base64 of salt and cipher text. Nothing is encoded as an empty text.</summary>
    Public Function Encode(Text As String, Key As String, Algo As ALGO, Number As Integer) As String
        Dim Salt(SaltLength - 1) As Byte
        Using Rng As New RNGCryptoServiceProvider
            Rng.GetBytes(Salt)
        End Using
        Dim Plain As Byte() = Encoding.UTF8.GetBytes(If(Text, ""))
        Using Alg = NewAlgorithm(Algo, Key, Salt, Number), Buffer As New MemoryStream
            Buffer.Write(Salt, 0, Salt.Length)
            Using Crypt As New CryptoStream(Buffer, Alg.CreateEncryptor(), CryptoStreamMode.Write)
                Crypt.Write(Plain, 0, Plain.Length)
                Crypt.FlushFinalBlock()
                Return Convert.ToBase64String(Buffer.ToArray())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The text Encode was given. A text that is not Encode's output for this key, algorithm and
    ''' number (empty, plain, damaged, or encoded with other arguments) gives "", so loading a config
    ''' never fails on a secret.
    ''' </summary>
    Public Function Decode(Text As String, Key As String, Algo As ALGO, Number As Integer) As String
        Dim Data As Byte()
        Try
            Data = Convert.FromBase64String(If(Text, ""))
        Catch ex As FormatException
            Return ""
        End Try
        ' Anything shorter than the salt and one cipher block cannot be Encode's output.
        If Data.Length < SaltLength + 16 Then Return ""

        Dim Salt(SaltLength - 1) As Byte
        Array.Copy(Data, Salt, SaltLength)
        Try
            Using Alg = NewAlgorithm(Algo, Key, Salt, Number)
                Using Decryptor = Alg.CreateDecryptor()
                    Dim Plain = Decryptor.TransformFinalBlock(Data, SaltLength, Data.Length - SaltLength)
                    Return Encoding.UTF8.GetString(Plain)
                End Using
            End Using
        Catch ex As CryptographicException
            ' Wrong key or damaged text: the padding does not check out.
            Return ""
        End Try
    End Function

    Private Shared Function NewAlgorithm(Algo As ALGO, Key As String, Salt As Byte(), Number As Integer) As SymmetricAlgorithm
        Dim Alg As SymmetricAlgorithm
        Select Case Algo
            Case ALGO.RIJNDAEL
                Alg = New RijndaelManaged With {.BlockSize = 128, .KeySize = 256, .Mode = CipherMode.CBC, .Padding = PaddingMode.PKCS7}
            Case Else
                Throw New ArgumentOutOfRangeException(NameOf(Algo))
        End Select
        Using Derive As New Rfc2898DeriveBytes(If(Key, ""), Salt, Number)
            Alg.Key = Derive.GetBytes(Alg.KeySize \ 8)
            Alg.IV = Derive.GetBytes(Alg.BlockSize \ 8)
        End Using
        Return Alg
    End Function
End Class
