' Stand-in for the ad service at https://www.photoshow.example/WebService/ScreensaverWebService.asmx,
' which cannot be had here. It listens on 127.0.0.1 alone, on the port given, and answers the two
' SOAP 1.1 calls that the screensaver makes, GetVer2AdHash and UpdateVer2Ad (document/literal,
' wrapped), from the GIF file given, read afresh at each call. Run: mono AdService.exe PORT GIF
Imports System.Security.Cryptography

Module AdService
    Private Const ServiceNamespace As String = "https://www.photoshow.example"

    Sub Main(args() As String)
        Dim ad As String = args(1)
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Listening on http://127.0.0.1:" & args(0) & "/ with " & ad)
        While True
            Dim context As HttpListenerContext = listener.GetContext()
            Dim action As String = If(context.Request.Headers("SOAPAction"), "").Trim(""""c)
            Dim method As String = action.Substring(action.LastIndexOf("/"c) + 1)
            Dim result As String = Nothing
            If action = ServiceNamespace & "/GetVer2AdHash" Then
                Using sha As New SHA512Managed
                    result = Convert.ToBase64String(sha.ComputeHash(File.ReadAllBytes(ad)))
                End Using
            ElseIf action = ServiceNamespace & "/UpdateVer2Ad" Then
                result = Convert.ToBase64String(File.ReadAllBytes(ad))
            End If
            If result Is Nothing Then
                context.Response.StatusCode = 400
            Else
                Console.WriteLine(method)
                Dim body As Byte() = Encoding.UTF8.GetBytes(
                    "<?xml version=""1.0"" encoding=""utf-8""?>" &
                    "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                    "<" & method & "Response xmlns=""" & ServiceNamespace & """><" & method & "Result>" & result & "</" & method & "Result></" & method & "Response>" &
                    "</soap:Body></soap:Envelope>")
                context.Response.ContentType = "text/xml; charset=utf-8"
                context.Response.OutputStream.Write(body, 0, body.Length)
            End If
            context.Response.Close()
        End While
    End Sub
End Module
