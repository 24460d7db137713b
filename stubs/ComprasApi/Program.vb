' Stand-in for the purchases web API that ComprasPOST posts compras.json to.
' Usage: mono ComprasApi.exe [address, default http://127.0.0.1:8080/] [API key]
' Answers a POST of {sucursal, compras: [...]} with 200 and what it received; 401 when a key is set
' and the URI does not end in /X-API-KEY/<key>; 400 for a body that is not such JSON.
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Module Program

    Sub Main(ByVal args As String())
        Dim listener = Start(If(args.Length > 0, args(0), "http://127.0.0.1:8080/"), If(args.Length > 1, args(1), ""))
        Console.WriteLine("Listening on " & String.Join(", ", listener.Prefixes))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Starts listening on the address and answers each request on the thread pool.</summary>
    Public Function Start(ByVal address As String, ByVal apiKey As String) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add(address)
        listener.Start()
        Threading.ThreadPool.QueueUserWorkItem(
            Sub()
                While listener.IsListening
                    Answer(listener.GetContext(), apiKey)
                End While
            End Sub)
        Return listener
    End Function

    Private Sub Answer(ByVal ctx As HttpListenerContext, ByVal apiKey As String)
        Dim status As Integer
        Dim reply As String
        If apiKey <> "" AndAlso Not ctx.Request.Url.AbsolutePath.EndsWith("/X-API-KEY/" & apiKey) Then
            status = 401 : reply = "{""error"":""API key""}"
        Else
            Try
                Dim body = JObject.Parse(New StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd())
                Dim received = New With {.sucursal = CStr(body("sucursal")), .compras = CType(body("compras"), JArray).Count}
                status = 200 : reply = JsonConvert.SerializeObject(received)
            Catch ex As Exception
                status = 400 : reply = JsonConvert.SerializeObject(New With {.error = ex.Message})
            End Try
        End If
        Console.WriteLine(Date.Now.ToString("HH:mm:ss") & " " & ctx.Request.HttpMethod & " " & ctx.Request.Url.AbsolutePath & " -> " & status & " " & reply)
        Dim bytes = Encoding.UTF8.GetBytes(reply)
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "application/json"
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub
End Module
