' Stand-in for the error-reporting server (error-reporting/submit.php) that the Migration Wizard
' posts unhandled-exception reports to. It listens on the given prefix (by default port 80 of
' every address; point the wizard's host name at 127.0.0.1 in the hosts file) and prints each
' report it receives: program, exception_type and the first line of exception.
Imports System.IO
Imports System.Net

Module Program
    Sub Main(ByVal args As String())
        Dim prefix As String = If(args.Length > 0, args(0), "http://+:80/error-reporting/")
        Using listener As New HttpListener
            listener.Prefixes.Add(prefix)
            listener.Start()
            Console.WriteLine("listening on " & prefix)
            Do
                Dim context As HttpListenerContext = listener.GetContext()
                Dim body As String
                Using reader As New StreamReader(context.Request.InputStream, context.Request.ContentEncoding)
                    body = reader.ReadToEnd()
                End Using
                Dim form = System.Web.HttpUtility.ParseQueryString(body)
                Dim exceptionText As String = If(form("exception"), String.Empty)
                Console.WriteLine("report " & context.Request.HttpMethod & " " & context.Request.Url.AbsolutePath & _
                                  " program=" & form("program") & " exception_type=" & form("exception_type") & _
                                  " exception=" & exceptionText.Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault())
                Console.Out.Flush()
                Dim reply As Byte() = Text.Encoding.UTF8.GetBytes("OK")
                context.Response.StatusCode = 200
                context.Response.OutputStream.Write(reply, 0, reply.Length)
                context.Response.Close()
            Loop
        End Using
    End Sub
End Module
