Imports System.IO
Imports System.Text
Imports ElvaRia.Components.Packages

''' <summary>
''' Encryption of library and package files and of stored secrets, on the Encryption scheme of
''' ElvaRia.Components.Packages: the first BLOCK_SIZE bytes of a file are encrypted in place, files
''' shorter than that stay as they are; strings are DES-encrypted bytes.
''' </summary>
Public Class CvCrypto
    Implements IDisposable

    ''' <summary>
    ''' Size of the encrypted head of a file, as Encryption reads and writes it.
    ''' </summary>
    Public Const BLOCK_SIZE As Integer = 65536

    Private hdlEncryption As New Encryption()

    Public Sub EncryptFile(ByVal filePath As String)
        hdlEncryption.EncryptFile(filePath)
    End Sub

    Public Sub DecryptFile(ByVal filePath As String)
        hdlEncryption.DecryptFile(filePath)
    End Sub

    ''' <summary>
    ''' Decrypts the head of an encrypted file read into memory (BLOCK_SIZE bytes).
    ''' </summary>
    Public Function DecryptBlock(ByVal data As Byte()) As Byte()
        Return hdlEncryption.DecryptData(data)
    End Function

    Public Function EncryptString(ByVal value As String) As Byte()
        Return hdlEncryption.EncryptString(Encoding.ASCII.GetBytes(value))
    End Function

    ''' <summary>
    ''' The zero bytes that pad the last DES block are dropped.
    ''' </summary>
    Public Function DecryptString(ByVal data As Byte()) As String
        Return Encoding.ASCII.GetString(hdlEncryption.DecryptString(data)).TrimEnd(ChrW(0))
    End Function

    Public Function EncryptTo64BaseString(ByVal value As String) As String
        Return Convert.ToBase64String(EncryptString(value))
    End Function

    Public Function DecryptFrom64BaseString(ByVal value As String) As String
        Return DecryptString(Convert.FromBase64String(value))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        hdlEncryption = Nothing
    End Sub

End Class
