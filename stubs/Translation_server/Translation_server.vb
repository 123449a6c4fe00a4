' Stand-in for Google's mobile translation page, which cannot be reached here: a small HTTP server
' on 127.0.0.1 answering GET /m?hl=..&sl=..&tl=..&ie=UTF-8&prev=_m&q=.. with a page whose
' <div class="result-container"> holds q marked with the target language tl. It has no dictionary.
' A tl that is empty or names no known language gets a page with no result, as an unusable request
' does. Usage: Translation_server.exe [port], 8085 when none is given.
Imports System.Net
Imports System.Web

Public Module Translation_server
    Public Function Start(Port As Integer) As HttpListener
        Dim Listener As New HttpListener()
        Listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        Listener.Start()
        Threading.Tasks.Task.Run(Sub() Serve(Listener))
        Return Listener
    End Function

    Private Sub Serve(Listener As HttpListener)
        Do While Listener.IsListening
            Dim Context As HttpListenerContext
            Try
                Context = Listener.GetContext()
            Catch ex As Exception When Not Listener.IsListening
                Exit Do
            End Try
            Dim Target As String = If(Context.Request.QueryString("tl"), "")
            Dim Result As String = ""
            If Target <> "" AndAlso System.Globalization.CultureInfo.GetCultures(System.Globalization.CultureTypes.NeutralCultures).Any(Function(c) c.Name = Target) Then
                Result = "<div class=""result-container"">" & HttpUtility.HtmlEncode("[" & Target & "] " & Context.Request.QueryString("q")) & "</div>"
            End If
            Dim Page As Byte() = Text.Encoding.UTF8.GetBytes("<html><body><div class=""header"">Translate</div>" & Result & "</body></html>")
            Context.Response.ContentType = "text/html; charset=UTF-8"
            Context.Response.OutputStream.Write(Page, 0, Page.Length)
            Context.Response.Close()
        Loop
    End Sub

    Public Sub Main(Arguments As String())
        Dim Port As Integer = If(Arguments.Length > 0, CInt(Arguments(0)), 8085)
        Start(Port)
        Console.WriteLine("Translation stand-in on http://127.0.0.1:" & Port & "/m")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
