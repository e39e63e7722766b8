''' <summary>
''' The Blowfish cipher behind bfEncryptCode and bfDecryptCode, keyed by a text. The cipher is
''' BouncyCastle's BlowfishEngine, block by block (ECB) with PKCS7 padding.
''' </summary>
Public Class BlowFish
    Private bfKey As Org.BouncyCastle.Crypto.Parameters.KeyParameter

    Public Sub New(ByVal key As String)
        bfKey = New Org.BouncyCastle.Crypto.Parameters.KeyParameter(System.Text.Encoding.UTF8.GetBytes(key))
    End Sub

    Public Function EncodeBytes(ByVal plainBytes() As Byte) As Byte()
        EncodeBytes = runCipher(True, plainBytes)
    End Function

    ''' <summary>
    ''' Returns Nothing when the bytes are no code of this key: not whole blocks, or a wrong padding.
    ''' </summary>
    Public Function DecodeBytes(ByVal codeBytes() As Byte) As Byte()
        Try
            DecodeBytes = runCipher(False, codeBytes)
        Catch ex As Org.BouncyCastle.Crypto.CryptoException
            DecodeBytes = Nothing
        End Try
    End Function

    Private Function runCipher(ByVal forEncryption As Boolean, ByVal data() As Byte) As Byte()
        Dim cipher As New Org.BouncyCastle.Crypto.Paddings.PaddedBufferedBlockCipher(New Org.BouncyCastle.Crypto.Engines.BlowfishEngine())
        cipher.Init(forEncryption, bfKey)
        runCipher = cipher.DoFinal(data)
    End Function
End Class
