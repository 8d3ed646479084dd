Imports System.Security.Cryptography
Imports System.Text
Imports System.IO


Public Class Encryption
    Public Sub EncryptFile(ByVal fileName As String)

        Dim fileStream As FileStream

        Try
            ' open file
            fileStream = OpenFile(fileName)

            ' read data from file
            Dim data() As Byte = ReadDataFromFile(fileStream)

            ' check for EOF
            If data Is Nothing Then
                Exit Sub
            End If

            ' encrypt data
            WriteDataToFile(fileStream, EncryptData(data))

        Catch ex As Exception
            MsgBox("ElvaRia Exchange encountered an error while processing the file. Error: -2141" + vbCr + vbCr + "Please contact your system administrator." + vbCr + vbCr + "For more information please visit: http://www.vendor.example/support/", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "ElvaRia Exchange")
        Finally
            ' close the file
            If Not fileStream Is Nothing Then
                fileStream.Close()
            End If
        End Try

    End Sub

    Public Sub DecryptFile(ByVal fileName As String)

        Dim fileStream As FileStream

        Try
            ' open file
            fileStream = OpenFile(fileName)

            ' read data from file
            Dim data() As Byte = ReadDataFromFile(fileStream)

            ' check for EOF
            If data Is Nothing Then
                Exit Sub
            End If

            ' decrypt data
            WriteDataToFile(fileStream, DecryptData(data))

        Catch ex As Exception
            MsgBox("ElvaRia Exchange encountered an error while processing the file. Error: -2142" + vbCr + vbCr + "Please contact your system administrator." + vbCr + vbCr + "For more information please visit: http://www.vendor.example/support/", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "ElvaRia Exchange")
            Console.WriteLine(ex)
        Finally
            ' close the file
            If Not fileStream Is Nothing Then
                fileStream.Close()
            End If
        End Try

    End Sub

    Private Function OpenFile(ByVal fileName As String) As FileStream

        Return New FileStream(fileName, FileMode.Open, FileAccess.ReadWrite)

    End Function

    Private Function ReadDataFromFile(ByVal fileStream As FileStream) As Byte()

        Dim reader As New BinaryReader(fileStream)
        Dim data() As Byte = reader.ReadBytes(65536)

        If data.Length < 65536 Then
            Return Nothing
        Else
            Return data
        End If

    End Function

    Private Function WriteDataToFile(ByVal fileStream As FileStream, ByRef data() As Byte) As Boolean

        Dim writer As New BinaryWriter(fileStream)
        writer.BaseStream.Seek(0, SeekOrigin.Begin)
        writer.Write(data, 0, 65536)
        writer.Close()
        Return True

    End Function

    Public Function EncryptData(ByVal data() As Byte) As Byte()

        Dim memoryStream As New MemoryStream()
        Dim rijndaelManaged As New RijndaelManaged
        rijndaelManaged.Padding = PaddingMode.None
        Dim testKey() As Byte = Encoding.ASCII.GetBytes("KEY_HERE_16_BYTE")
        Dim testIV() As Byte = {65, 93, 7, 43, 155, 63, 154, 80, 32, 219, 1, 55, 67, 13, 247, 16}

        Dim cryptoStream As New CryptoStream(memoryStream, rijndaelManaged.CreateEncryptor(testKey, testIV), CryptoStreamMode.Write)
        Dim binaryWriter As New BinaryWriter(cryptoStream)
        binaryWriter.Write(data)
        binaryWriter.Close()

        memoryStream.Close()
        data = memoryStream.ToArray()

        Return data

    End Function

    Public Function DecryptData(ByVal data() As Byte) As Byte()

        Dim decryptCount As Integer = 0
        Dim memoryStream As New MemoryStream(data)
        Dim rijndaelManaged As New RijndaelManaged
        rijndaelManaged.Padding = PaddingMode.None
        Dim testKey() As Byte = Encoding.ASCII.GetBytes("KEY_HERE_16_BYTE")
        Dim testIV() As Byte = {65, 93, 7, 43, 155, 63, 154, 80, 32, 219, 1, 55, 67, 13, 247, 16}

        Dim cryptoStream As New CryptoStream(memoryStream, rijndaelManaged.CreateDecryptor(testKey, testIV), CryptoStreamMode.Read)
        Dim binaryReader As New BinaryReader(cryptoStream)
        data = binaryReader.ReadBytes(data.Length)

        memoryStream.Close()
        cryptoStream.Close()

        Return data

    End Function

    Public Function EncryptString(ByVal data() As Byte) As Byte()

        Dim memoryStream As New MemoryStream()
        Dim desProvider As New DESCryptoServiceProvider
        desProvider.Padding = PaddingMode.None
        Dim testKey() As Byte = Encoding.ASCII.GetBytes("KEY_HERE")
        Dim testIV() As Byte = {65, 93, 7, 43, 155, 63, 154, 80}
        desProvider.Padding = PaddingMode.Zeros

        Dim cryptoStream As New CryptoStream(memoryStream, desProvider.CreateEncryptor(testKey, testIV), CryptoStreamMode.Write)
        Dim binaryWriter As New BinaryWriter(cryptoStream)
        binaryWriter.Write(data)
        binaryWriter.Close()

        memoryStream.Close()
        data = memoryStream.ToArray()

        Return data

    End Function

    Public Function DecryptString(ByVal data() As Byte) As Byte()

        Dim decryptCount As Integer = 0
        Dim memoryStream As New MemoryStream(data)
        Dim desProvider As New DESCryptoServiceProvider
        desProvider.Padding = PaddingMode.None
        Dim testKey() As Byte = Encoding.ASCII.GetBytes("KEY_HERE")
        Dim testIV() As Byte = {65, 93, 7, 43, 155, 63, 154, 80}

        desProvider.Padding = PaddingMode.Zeros
        Dim cryptoStream As New CryptoStream(memoryStream, desProvider.CreateDecryptor(testKey, testIV), CryptoStreamMode.Read)
        Dim binaryReader As New BinaryReader(cryptoStream)
        data = binaryReader.ReadBytes(data.Length)

        memoryStream.Close()
        cryptoStream.Close()

        Return data

    End Function

    Public Shared Function SimpleDecrypt(ByVal str() As Byte) As String
        Dim encryptor As New Encryption
        ' The zero padding of DecryptString is dropped with the NUL characters.
        Return System.Text.Encoding.ASCII.GetString(encryptor.DecryptString(str)).Replace(Chr(0), "")
    End Function

    Public Shared Function SimpleEncrypt(ByVal str As String) As Byte()
        Dim encryptor As New Encryption
        Return encryptor.EncryptString(System.Text.Encoding.ASCII.GetBytes(str))
    End Function

    Public Shared Function MD5Encrypt(ByVal str As String) As String
        Using md5 As MD5 = MD5.Create()
            Dim sb As New StringBuilder()
            For Each b As Byte In md5.ComputeHash(Encoding.UTF8.GetBytes(str))
                sb.Append(b.ToString("x2"))
            Next
            Return sb.ToString()
        End Using
    End Function

End Class
