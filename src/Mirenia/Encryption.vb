Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Mirenia
Public Class Encryption
    Public Const FILE_EXT As String = "tlc"

    Public Event Progress(sender As Object, e As EncryptProgressEventArgs)

    ''' <summary>
    ''' Encrypts the source file into the destination by deriving the key and IV from the password,
    ''' then pushing the plaintext through a CryptoStream in 1024-byte chunks. It raises Preparing,
    ''' Started, throttled BytesRead and Completed on one shared args object. It returns the number
    ''' of plaintext bytes read, which is smaller than the full file length if a handler cancelled.
    ''' </summary>
    Public Function EncryptFile2(sourceFile As String, destFile As String, password As String) As Long
        Dim totalBytesTransferred As Long = 0
        Dim encryptor As ICryptoTransform = Nothing
        Dim e As New EncryptProgressEventArgs
        RaiseEventProgress_Preparing(e, sourceFile, destFile)
        Try
            logTime("Using rijndael ")
            Using rijndael As New RijndaelManaged()
                Dim key As Byte() = Nothing
                Dim iv As Byte() = Nothing
                ' Both values are derived from the password, so the same password yields the same
                ' key and IV that DecryptFile2 derives; KeySize and BlockSize are in bits and are
                ' divided by 8 in the helper.
                GenerateKeyFromPassword(password, rijndael.KeySize, key, rijndael.BlockSize, iv)
                rijndael.Key = key
                rijndael.IV = iv
                encryptor = rijndael.CreateEncryptor()
                logTime("Using outFs ")
                ' The nested Usings dispose inner-first: inFs, then cryptStrm, which writes the
                ' final padded block into outFs, then outFs. Closing outFs before cryptStrm would
                ' lose that last block.
                Using outFs As New FileStream(destFile, FileMode.Create, FileAccess.Write)
                    logTime("Using cryptStrm ")
                    Using cryptStrm As New CryptoStream(outFs, encryptor, CryptoStreamMode.Write)
                        logTime("Using inFs ")
                        ' FileShare.ReadWrite allows the source to be opened here even while
                        ' another handle has it open for writing.
                        Using inFs As New FileStream(sourceFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                            logTime("start read")
                            ' TotalBytesToTransfer is the plaintext length, so BytesTransferred
                            ' can reach it exactly.
                            RaiseEventProgress_Started(e, inFs.Length)
                            Const BLOCK_SIZE As Integer = 1024
                            Dim size As Integer
                            Dim buffer(BLOCK_SIZE - 1) As Byte
                            Do
                                size = inFs.Read(buffer, 0, buffer.Length)
                                If size = 0 Then Exit Do
                                cryptStrm.Write(buffer, 0, size)
                                totalBytesTransferred += size
                                RaiseEventProgress_BytesRead(e, totalBytesTransferred)
                                ' Cancel is read after every chunk, even when no event was raised
                                ' for that chunk. Leaving the loop still disposes the streams, so
                                ' the destination keeps the encrypted prefix written so far.
                                If e.Cancel Then Exit Do
                            Loop
                            logTime("end read")
                        End Using
                        logTime("end Using inFs")
                    End Using
                    logTime("end Using cryptStrm")
                End Using
                logTime("end Using outFs")
            End Using
            logTime("end Using rijndael")
        Catch ex As Exception
            Debug.WriteLine(Now.ToLongTimeString)
            Debug.WriteLine(ex.Message)
            ' A bare Throw keeps the original stack; Finally still disposes the encryptor, and
            ' Completed is skipped.
            Throw
        Finally
            If encryptor IsNot Nothing Then
                logTime("start encryptor.Dispose")
                encryptor.Dispose()
                logTime("end encryptor.Dispose")
            End If
        End Try
        If Not e.Cancel Then RaiseEventProgress_Completed(e)
        Return totalBytesTransferred
    End Function

    Private Shared Sub logTime(pLog As String)
        Debug.WriteLine(Now.ToString("HH:mm:ss fff ") & pLog)
    End Sub

    Public Enum enmEndState
        Completed
        Canceled
        Aborted
        PasswordNotMatch
    End Enum


    ''' <summary>
    ''' Reverses EncryptFile2 using the same password-derived key and IV. Instead of throwing, it
    ''' reports how the run ended: a CryptographicException is mapped to PasswordNotMatch.
    ''' </summary>
    Public Function DecryptFile2(sourceFile As String, destFile As String, password As String) As enmEndState
        ' Stays Aborted unless the loop sets Canceled or the run reaches the end of all the Usings
        ' without an exception.
        Dim esRet As enmEndState = enmEndState.Aborted
        Dim totalBytesTransferred As Long = 0
        Dim decryptor As ICryptoTransform = Nothing
        Dim e As New EncryptProgressEventArgs
        ' The arguments are swapped relative to encryption, so DecryptedFile is always the
        ' plaintext side, here the destination.
        RaiseEventProgress_Preparing(e, destFile, sourceFile)
        Try
            Using rijndael As New RijndaelManaged()
                Dim key As Byte() = Nothing
                Dim iv As Byte() = Nothing
                GenerateKeyFromPassword(password, rijndael.KeySize, key, rijndael.BlockSize, iv)
                rijndael.Key = key
                rijndael.IV = iv
                decryptor = rijndael.CreateDecryptor
                Using inFs As New FileStream(sourceFile, FileMode.Open, FileAccess.Read)
                    Using cryptStrm As New CryptoStream(inFs, decryptor, CryptoStreamMode.Read)
                        Using outFs As New FileStream(destFile, FileMode.Create, FileAccess.Write)
                            ' The total is the ciphertext length, but the count is of plaintext
                            ' bytes, which are shorter by the padding. For example, with 100
                            ' plaintext bytes the total is 112 and the count ends at 100.
                            RaiseEventProgress_Started(e, inFs.Length)
                            Const BLOCK_SIZE As Integer = 1024
                            Dim lenBuf As Integer
                            Dim buffer(BLOCK_SIZE - 1) As Byte
                            Do
                                lenBuf = cryptStrm.Read(buffer, 0, buffer.Length)
                                If lenBuf = 0 Then Exit Do
                                outFs.Write(buffer, 0, lenBuf)
                                totalBytesTransferred += lenBuf
                                RaiseEventProgress_BytesRead(e, totalBytesTransferred)
                                If e.Cancel Then
                                    esRet = enmEndState.Canceled
                                    Exit Do
                                End If
                            Loop
                        End Using
                    End Using
                End Using
            End Using
            ' Reached only without an exception, because disposing cryptStrm can throw on bad
            ' padding.
            If esRet <> enmEndState.Canceled Then esRet = enmEndState.Completed
        Catch ex As Exception
            Debug.WriteLine(Now.ToLongTimeString)
            Debug.WriteLine(ex.Message)
            ' After a cancel, any error raised while closing is swallowed and Canceled is
            ' returned.
            If esRet = enmEndState.Canceled Then
                ' Closing a stream that was not read to the end can fail on its final block.
            ElseIf TypeOf ex Is CryptographicException Then
                ' Any CryptographicException, whatever its cause, becomes PasswordNotMatch; other
                ' errors propagate.
                esRet = enmEndState.PasswordNotMatch
            Else
                Throw
            End If
        Finally
            If decryptor IsNot Nothing Then
                logTime("start decryptor.Dispose")
                decryptor.Dispose()
                logTime("end decryptor.Dispose")
            End If
        End Try
        If esRet = enmEndState.Completed Then
            RaiseEventProgress_Completed(e)
        End If
        Return esRet
    End Function

    ''' <summary>
    ''' 2 MiB, which is 2097152 bytes, the spacing of BytesRead events.
    ''' </summary>
    Private Const BLOCK_BYTES As Long = 1024 * 1024 * 2

    Private Sub RaiseEventProgress_Preparing(ByRef pEventArgs As EncryptProgressEventArgs, pDecryptedFile As String, pEncryptedFile As String)
        With pEventArgs
            .EventType = EncriptionProgressEventType.Preparing
            .DecryptedFile = pDecryptedFile
            .EncryptedFile = pEncryptedFile
        End With
        RaiseEvent Progress(Me, pEventArgs)
    End Sub

    Private Sub RaiseEventProgress_Started(ByRef pEventArgs As EncryptProgressEventArgs, pTotalBytesToTransfer As Long)
        With pEventArgs
            .EventType = EncriptionProgressEventType.Started
            .TotalBytesToTransfer = pTotalBytesToTransfer
        End With
        RaiseEvent Progress(Me, pEventArgs)
    End Sub


    ''' <summary>
    ''' Raises only when the running total is an exact multiple of 2097152. With full 1024-byte
    ''' reads, that is every 2048th chunk; after a short read the total can stop landing on
    ''' multiples.
    ''' </summary>
    Private Sub RaiseEventProgress_BytesRead(ByRef pEventArgs As EncryptProgressEventArgs, pTotalBytesTransferred As Long)
        With pEventArgs
            .EventType = EncriptionProgressEventType.BytesRead
            .BytesTransferred = pTotalBytesTransferred
        End With
        If pTotalBytesTransferred Mod BLOCK_BYTES = 0 Then
            RaiseEvent Progress(Me, pEventArgs)
        End If
    End Sub

    Private Sub RaiseEventProgress_Completed(ByRef pEventArgs As EncryptProgressEventArgs)
        With pEventArgs
            .EventType = EncriptionProgressEventType.Completed
        End With
        RaiseEvent Progress(Me, pEventArgs)
    End Sub

    ''' <summary>
    ''' PBKDF2 with a fixed salt and 1000 iterations, so the output depends only on the password.
    ''' The two GetBytes calls continue one stream: with 256-bit keys and 128-bit blocks, the key is
    ''' the first 32 bytes and the IV the next 16. Swapping the calls changes both values.
    ''' </summary>
    Private Shared Sub GenerateKeyFromPassword(password As String, keySize As Integer,
                            ByRef key As Byte(), blockSize As Integer, ByRef iv As Byte())
        Dim saltValueBytes As Byte() = _
            Encoding.UTF8.GetBytes("ExampleSaltPhrase")
        Dim deriveBytes As New Rfc2898DeriveBytes(password, saltValueBytes)
        deriveBytes.IterationCount = 1000

        key = deriveBytes.GetBytes(keySize \ 8)
        iv = deriveBytes.GetBytes(blockSize \ 8)
    End Sub

End Class
End Namespace
