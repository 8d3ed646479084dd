Imports System.IO
Imports System.Security.Cryptography

Public Class Encryption
    Private Const encryptLength As Integer = 65536
    Dim key() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Dim iv() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Dim crypto As New RijndaelManaged

    Dim fileStream As FileStream

    Public Sub EncryptFile(ByVal fileName As String)
        Try
            fileStream = OpenFile(fileName)
            Dim data As Byte() = ReadDataFromFile(fileStream)

            If data Is Nothing Then Exit Sub

            WriteDataToFile(fileStream, EncryptData(data))
        Catch ex As Exception
            MsgBox("ElvaRia Publisher encountered an error while processing the file." & "Error: -2141" + ControlChars.Cr + ControlChars.Cr + "Please contact your system administrator.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ElvaRia Publisher")
        Finally
            If fileStream IsNot Nothing Then fileStream.Close()
        End Try
    End Sub

    Public Sub DecryptFile(ByVal fileName As String)
        Try
            fileStream = OpenFile(fileName)
            Dim data As Byte() = ReadDataFromFile(fileStream)

            If data Is Nothing Then Exit Sub

            WriteDataToFile(fileStream, DecryptData(data))
        Catch ex As Exception
                MsgBox("ElvaRia Publisher encountered an error while processing the file. Error: -2142" + ControlChars.Cr + ControlChars.Cr + "Please contact your system administrator.", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "ElvaRia Publisher")
        Finally
            If fileStream IsNot Nothing Then fileStream.Close()
        End Try
    End Sub

    Private Function OpenFile(ByVal fileName As String) As FileStream
        Return New FileStream(fileName, FileMode.Open, FileAccess.ReadWrite)
    End Function

    Private Function ReadDataFromFile(ByVal fileStream As FileStream) As Byte()
        Dim reader As New BinaryReader(fileStream)
        Dim data As Byte() = reader.ReadBytes(encryptLength)

        If (data.Length < encryptLength) Then
            Return Nothing
        End If

        Return data
    End Function

    Private Function WriteDataToFile(ByVal fileStream As FileStream, ByRef data As Byte()) As Boolean
        Dim writer As New BinaryWriter(fileStream)
        writer.BaseStream.Seek(0, SeekOrigin.Begin)
        writer.Write(data, 0, encryptLength)
        writer.Close()

        Return True
    End Function

    Private Function EncryptData(ByVal data As Byte()) As Byte()
        Dim cryptStream As New MemoryStream
        crypto.Padding = PaddingMode.None
        Dim encStream As New CryptoStream(cryptStream, crypto.CreateEncryptor(key, iv), CryptoStreamMode.Write)
        Dim writer As New BinaryWriter(encStream)

        writer.Write(data)
        writer.Close()
        cryptStream.Close()

        data = cryptStream.ToArray
        Return data
    End Function

    Private Function DecryptData(ByVal data As Byte()) As Byte()
        Dim cryptStream As New MemoryStream(data)
        crypto.Padding = PaddingMode.None
        Dim encStream As New CryptoStream(cryptStream, crypto.CreateDecryptor(key, iv), CryptoStreamMode.Read)
        Dim reader As New BinaryReader(encStream)
        data = reader.ReadBytes(data.Length)
        cryptStream.Close()
        encStream.Close()

        Return data
    End Function

    Public Function EncryptString(ByVal data As Byte()) As Byte()
        Dim cryptStream As New MemoryStream
        Dim desProvider As New DESCryptoServiceProvider
        desProvider.Padding = PaddingMode.None

        Dim key() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Dim iv() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}

        desProvider.Padding = PaddingMode.Zeros

        Dim encStream As New CryptoStream(cryptStream, desProvider.CreateEncryptor(key, iv), CryptoStreamMode.Write)
        Dim writer As New BinaryWriter(encStream)
        writer.Write(data)
        writer.Close()
        cryptStream.Close()

        data = cryptStream.ToArray
        Return data
    End Function

    Public Function DecryptString(ByVal data As Byte()) As Byte()
        Dim cryptStream As New MemoryStream(data)
        Dim desProvider As New DESCryptoServiceProvider
        desProvider.Padding = PaddingMode.None

        Dim key() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Dim iv() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}

        desProvider.Padding = PaddingMode.Zeros
        Dim encStream As New CryptoStream(cryptStream, desProvider.CreateDecryptor(key, iv), CryptoStreamMode.Read)
        Dim reader As New BinaryReader(encStream)

        data = reader.ReadBytes(data.Length)
        cryptStream.Close()
        encStream.Close()

        Return data
    End Function

End Class
