Imports System.Security.Cryptography
Imports System.IO

Public Class Encryption
    Const encryptLength As Int32 = 65536

    Dim key As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Dim iv As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Dim crypto As New RijndaelManaged()
    Dim fileStream As FileStream

    Public Sub EncryptFile(ByVal fileName As String)
        Try
            fileStream = OpenFile(fileName)
            Dim data As Byte() = ReadDataFromFile(fileStream)

            If data Is Nothing Then
                Exit Sub
            End If

            WriteDataToFile(fileStream, EncryptData(data))


        Catch ex As PathTooLongException
            MsgBox("Please specify a shorter video title in the ElvaRia Video Editor and try again." & vbCr & vbCr & _
                   "Error: " & ex.Message.ToString, MsgBoxStyle.Critical, "ElvaRia")
        Catch ex As Exception
            MsgBox("ElvaRia encountered an error while processing the file." & _
                   "Error: -2141" & vbCr & vbCr & _
            "Please contact your system administrator." & vbCr & vbCr & _
            "For more information please visit the ElvaRia Support website", _
            MsgBoxStyle.Critical, "ElvaRia")
            Throw
        Finally
            If fileStream IsNot Nothing Then
                fileStream.Close()
            End If
        End Try

    End Sub

    Public Sub DecryptFile(ByVal fileName As String)
        Try
            fileStream = OpenFile(fileName)
            Dim data As Byte() = ReadDataFromFile(fileStream)

            If data Is Nothing Then
                Exit Sub
            End If

            WriteDataToFile(fileStream, DecryptData(data))
        Catch ex As Exception
            MsgBox("ElvaRia encountered an error while processing the file. " & _
               "Error: -2142" & vbCr & vbCr & _
        "Please contact your system administrator.", _
        MsgBoxStyle.Critical, "ElvaRia")
        Finally
            If fileStream IsNot Nothing Then
                fileStream.Close()
            End If
        End Try
    End Sub

    Private Function OpenFile(ByVal fileName As String) As FileStream

        Return New FileStream(fileName, FileMode.Open, FileAccess.ReadWrite)

    End Function
    Private Function ReadDataFromFile(ByVal fileStream As FileStream) As Byte()
        Dim reader As BinaryReader = New BinaryReader(CType(fileStream, Stream))
        Dim data As Byte()


        data = reader.ReadBytes(encryptLength)

        If data.Length < encryptLength Then
            Return Nothing
        Else
            Return data
        End If
    End Function
    Private Function WriteDataToFile(ByVal fileStream As FileStream, ByRef data As Byte()) As Boolean
        Dim writer As BinaryWriter = New BinaryWriter(CType(fileStream, Stream))

        writer.BaseStream.Seek(0, SeekOrigin.Begin)
        writer.Write(data, 0, encryptLength)

        writer.Close()

        Return True
    End Function

    Private Function EncryptData(ByVal data As Byte()) As Byte()
        Dim ms As New MemoryStream
        crypto.Padding = PaddingMode.None
        Dim cs As New CryptoStream(ms, crypto.CreateEncryptor(key, iv), CryptoStreamMode.Write)

        Dim writer As New BinaryWriter(CType(cs, Stream))

        writer.Write(data)
        writer.Close()
        ms.Close()

        data = ms.ToArray()
        Return data
    End Function
    Private Function DecryptData(ByVal data As Byte()) As Byte()
        Dim i As Integer = 0
        Dim ms As New MemoryStream(data)
        crypto.Padding = PaddingMode.None
        Dim cs As New CryptoStream(ms, crypto.CreateDecryptor(key, iv), CryptoStreamMode.Read)
        Dim reader As New BinaryReader(CType(cs, Stream))

        data = reader.ReadBytes(CInt(data.Length))


        ms.Close()
        cs.Close()


        Return data
    End Function


End Class
