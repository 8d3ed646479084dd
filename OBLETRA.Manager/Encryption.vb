Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Imports CaptureAndConvert

Public Class Encryption
    Private Const encryptLength As Integer = 65536
    Private key() As Byte = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16}
    Private iv() As Byte = {16, 15, 14, 13, 12, 11, 10, 9, 8, 7, 6, 5, 4, 3, 2, 1}
    Private crypto As New RijndaelManaged
    Private fileStream As FileStream

    Public Sub EncryptFile(ByVal fileName As String)
        Try
            'Open file
            fileStream = OpenFile(fileName)
            'Read data from file
            Dim data As Byte()
            data = ReadDataFromFile(fileStream)
            If data Is Nothing Then Exit Sub
            'Encrypt it
            data = EncryptData(data)
            'Write to file
            WriteDataToFile(fileStream, data)
        Catch ex As Exception
            Log("Encountered an exception on EncryptFile." & vbCrLf & vbCrLf & ex.ToString)
            Throw ex
        Finally
            If Not IsNothing(fileStream) Then fileStream.Close()
        End Try
    End Sub

    Private Function OpenFile(ByVal fileName As String) As FileStream
        Return New FileStream(fileName, FileMode.Open, FileAccess.ReadWrite)
    End Function

    Private Function ReadDataFromFile(ByVal fileStream As FileStream) As Byte()
        Dim binReader As New System.IO.BinaryReader(fileStream)
        Dim binData = binReader.ReadBytes(encryptLength)
        'Return nothing if file is too small
        If binData.Length < encryptLength Then Return Nothing
        Return binData
    End Function

    Private Function WriteDataToFile(ByVal fileStream As FileStream, ByRef data() As Byte) As Boolean
        Dim binWriter As New System.IO.BinaryWriter(fileStream)
        binWriter.BaseStream.Seek(0, System.IO.SeekOrigin.Begin)
        binWriter.Write(data, 0, encryptLength)
        Return True
    End Function

    Private Function EncryptData(ByVal data() As Byte) As Byte()
        Dim outputStream As New System.IO.MemoryStream
        crypto.Padding = PaddingMode.None
        Dim cs As New CryptoStream(outputStream, crypto.CreateEncryptor(key, iv), CryptoStreamMode.Write)
        Dim binWriter As New System.IO.BinaryWriter(cs)
        binWriter.Write(data)

        If Not IsNothing(binWriter) Then binWriter.Close()
        If Not IsNothing(outputStream) Then outputStream.Close()
        data = outputStream.ToArray

        Return data
    End Function

    Private Function DecryptData(ByVal data() As Byte) As Byte()
        Dim inputStream As New System.IO.MemoryStream(data)
        crypto.Padding = PaddingMode.None
        Dim binReader As New System.IO.BinaryReader(New CryptoStream(inputStream, crypto.CreateDecryptor(key, iv), CryptoStreamMode.Read))
        data = binReader.ReadBytes(data.Length)

        If Not IsNothing(inputStream) Then inputStream.Close()
        If Not IsNothing(binReader) Then binReader.Close()

        Return data
    End Function

    Public Function EncryptString(ByVal data() As Byte) As Byte()
        Dim outputStream As New System.IO.MemoryStream
        Dim crypto As New DESCryptoServiceProvider

        crypto.Padding = PaddingMode.None
        Dim key() As Byte = {1, 2, 3, 4, 5, 6, 7, 8}
        Dim desIV() As Byte = {8, 7, 6, 5, 4, 3, 2, 1}

        crypto.Padding = PaddingMode.Zeros
        Dim cs As New CryptoStream(outputStream, crypto.CreateEncryptor(key, desIV), CryptoStreamMode.Write)

        Dim binWriter As New System.IO.BinaryWriter(cs)
        binWriter.Write(data)
        binWriter.Close()
        outputStream.Close()
        data = outputStream.ToArray
        Return data
    End Function

    Public Function DecryptString(ByVal data() As Byte) As Byte()
        Dim inputStream As New System.IO.MemoryStream(data)
        Dim crypto As New DESCryptoServiceProvider
        crypto.Padding = PaddingMode.None
        Dim key() As Byte = {1, 2, 3, 4, 5, 6, 7, 8}
        Dim desIV() As Byte = {8, 7, 6, 5, 4, 3, 2, 1}

        crypto.Padding = PaddingMode.Zeros
        Dim binReader As New System.IO.BinaryReader(New CryptoStream(inputStream, crypto.CreateDecryptor(key, desIV), CryptoStreamMode.Read))
        data = binReader.ReadBytes(data.Length)

        inputStream.Close()
        binReader.Close()
        Return data
    End Function

    Public Shared Function SimpleDecrypt(ByVal str() As Byte) As String
        Dim encryptor As New Encryption
        Dim decryptedbytes As Byte()
        decryptedbytes = encryptor.DecryptString(str)

        Dim decryptedString As String = ""
        For Each c As Char In System.Text.ASCIIEncoding.ASCII.GetString(decryptedbytes).ToCharArray()
            If c <> Chr(0) Then
                decryptedString &= c.ToString
            End If
        Next
        Return decryptedString
    End Function

    Public Shared Function SimpleEncrypt(ByVal str As String) As Byte()
        Dim encryptor As New Encryption
        Return encryptor.EncryptString(System.Text.ASCIIEncoding.ASCII.GetBytes(str))
    End Function

    Private Sub Log(ByVal msg As String)
        CaptureAndConvert.Utilities.Logger.Log(msg)
    End Sub

End Class
