' Runs the exchange stand-in (see ExchangeServer.vb) until the process is stopped:
'   ElvaRiaExchangeServer.exe [--prefix http://localhost:18025/] [--data exchange-data.txt] [--account user:password]
' The data file holds the master lists, one per line: category;id;parentId;name | channel;id;name |
' rating;id;name;code | series;id;name. Contributions are printed as received.
Imports ElvaRia.Exchange.Client.Component.Models

Module Program
    Sub Main(ByVal args As String())
        Dim prefix As String = "http://localhost:18025/"
        Dim dataFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "exchange-data.txt")
        Dim accounts As New List(Of String)
        For i As Integer = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--prefix" : prefix = args(i + 1)
                Case "--data" : dataFile = args(i + 1)
                Case "--account" : accounts.Add(args(i + 1))
            End Select
        Next
        Using server As New ExchangeServer(prefix) With {.Log = Console.Out}
            For Each account In accounts
                server.AddAccount(account.Split(":"c)(0), account.Substring(account.IndexOf(":"c) + 1))
            Next
            For Each line In IO.File.ReadAllLines(dataFile).Where(Function(l) l.Contains(";"))
                Dim f() As String = line.Split(";"c)
                Select Case f(0)
                    Case "category" : server.Categories.Add(New NewHomeCategory With {.Id = CULng(f(1)), .ParentId = CULng(f(2)), .Name = f(3)})
                    Case "channel" : server.Channels.Add(New MediaChannel With {.Id = CULng(f(1)), .Name = f(2)})
                    Case "rating" : server.Ratings.Add(New VideoRating With {.Id = CULng(f(1)), .Name = f(2), .Code = f(3)})
                    Case "series" : server.Series.Add(New VideoSeries With {.Id = CULng(f(1)), .Name = f(2)})
                End Select
            Next
            server.Start()
            Console.WriteLine("Exchange stand-in listening on " & prefix)
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
        End Using
    End Sub
End Module
