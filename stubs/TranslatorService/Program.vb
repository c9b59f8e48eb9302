' Stand-in for the two online translation services the package asks: Microsoft Translator (Text API v3:
' GET /languages, POST /translate) and Google Cloud Translation (API v2 as its client library sends it with
' an API key: GET <base>/v2/languages, POST <base>/v2, the body possibly gzip-compressed). It listens on
' http://localhost:<port>/ (the port is its one argument) until it is stopped. The languages it lists are
' .NET's neutral cultures with two-letter codes. It cannot translate: each "translation" is the input text
' with the target language code in front, e.g. "de: Close".
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json.Linq

Module Program

    Function Main(args As String()) As Integer
        Dim Port As Integer
        If args.Length <> 1 OrElse Not Integer.TryParse(args(0), Port) Then
            Console.Error.WriteLine("Usage: mono TranslatorService.exe <port>")
            Return 2
        End If
        Dim Listener As New HttpListener()
        Listener.Prefixes.Add($"http://localhost:{Port}/")
        Listener.Start()
        Console.WriteLine($"Translator stand-in listening on http://localhost:{Port}/")
        Do
            Dim Context = Listener.GetContext()
            Dim Status = 200
            Dim Result As JToken
            Try
                Result = Answer(Context.Request)
                If Result Is Nothing Then Status = 404 : Result = New JObject(New JProperty("error", "Not found"))
            Catch ex As Exception
                Status = 400
                Result = New JObject(New JProperty("error", ex.Message))
            End Try
            Console.WriteLine($"{Context.Request.HttpMethod} {Context.Request.Url.PathAndQuery} -> {Status}")
            Dim Bytes = Encoding.UTF8.GetBytes(Result.ToString())
            Context.Response.StatusCode = Status
            Context.Response.ContentType = "application/json; charset=utf-8"
            Context.Response.ContentLength64 = Bytes.Length
            Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
            Context.Response.Close()
        Loop
    End Function

    ''' <summary>The answer to one request, or Nothing when no service has its path.</summary>
    Private Function Answer(Request As HttpListenerRequest) As JToken
        Dim Segments = Request.Url.AbsolutePath.Trim("/"c).Split("/"c)
        Dim Google = Segments.Contains("v2")
        Dim Cultures = CultureInfo.GetCultures(CultureTypes.NeutralCultures).Where(Function(c) c.Name.Length = 2).ToList()
        Select Case Segments.Last()
            Case "languages"
                If Google Then
                    Return New JObject(New JProperty("data", New JObject(New JProperty("languages",
                        New JArray(Cultures.Select(Function(c) New JObject(New JProperty("language", c.Name))))))))
                End If
                Return New JObject(New JProperty("translation", New JObject(Cultures.Select(Function(c) New JProperty(c.Name,
                    New JObject(New JProperty("name", c.EnglishName), New JProperty("nativeName", c.NativeName),
                                New JProperty("dir", If(c.TextInfo.IsRightToLeft, "rtl", "ltr"))))))))
            Case "v2"
                Dim Body = ReadBody(Request)
                Dim Target = CStr(Body("target"))
                Return New JObject(New JProperty("data", New JObject(New JProperty("translations",
                    New JArray(Body("q").Select(Function(q) New JObject(New JProperty("translatedText", $"{Target}: {q}"))))))))
            Case "translate"
                Dim Target = Request.QueryString("to")
                Return New JArray(ReadBody(Request).Select(Function(t) New JObject(New JProperty("translations",
                    New JArray(New JObject(New JProperty("text", $"{Target}: {t("Text")}"), New JProperty("to", Target)))))))
        End Select
        Return Nothing
    End Function

    Private Function ReadBody(Request As HttpListenerRequest) As JToken
        Dim Input = Request.InputStream
        If String.Equals(Request.Headers("Content-Encoding"), "gzip", StringComparison.OrdinalIgnoreCase) Then
            Input = New GZipStream(Input, CompressionMode.Decompress)
        End If
        Using Reader As New StreamReader(Input, Encoding.UTF8)
            Return JToken.Parse(Reader.ReadToEnd())
        End Using
    End Function

End Module
