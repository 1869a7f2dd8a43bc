' Stand-in for the CabineTRACK core server that the label printer station talks to. It answers the
' reachability check, serves run records from a CSV data file as the XML of a CWSRFIDRecord, and
' appends the tag observations it is sent to a file, answering each with its order number.
' Usage: CoreServerStandIn.exe [url prefix] [runs file] [observations file]
'   defaults: http://127.0.0.1:8531/core/, runs.csv beside the exe, observations.xml in the current directory
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml.Linq

Module Program

    Private _runsFile As String
    Private _observationsFile As String
    Private _orderNumber As Integer

    Sub Main(ByVal args() As String)
        Dim prefix As String = If(args.Length > 0, args(0), "http://127.0.0.1:8531/core/")
        _runsFile = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "runs.csv"))
        _observationsFile = Path.GetFullPath(If(args.Length > 2, args(2), "observations.xml"))
        Dim listener As New HttpListener()
        listener.Prefixes.Add(prefix)
        listener.Start()
        Console.WriteLine("Core server stand-in at {0} (runs: {1}, observations: {2})", prefix, _runsFile, _observationsFile)
        Dim basePath As String = New Uri(prefix).AbsolutePath
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Handle(context, basePath)
            Catch ex As Exception
                Console.WriteLine("{0} {1} failed: {2}", context.Request.HttpMethod, context.Request.Url, ex.Message)
                Try
                    Reply(context, 500, ex.Message)
                Catch ' the listener may have answered and closed the response itself (e.g. 411)
                End Try
            End Try
        Loop
    End Sub

    Private Sub Handle(ByVal context As HttpListenerContext, ByVal basePath As String)
        Dim request As HttpListenerRequest = context.Request
        Dim route As String = request.Url.AbsolutePath
        route = If(route.StartsWith(basePath, StringComparison.OrdinalIgnoreCase), route.Substring(basePath.Length), "")
        If request.HttpMethod = "GET" AndAlso route = "" Then
            Reply(context, 200, "OK")
        ElseIf request.HttpMethod = "GET" AndAlso route.StartsWith("runs/") Then
            Dim record As XElement = FindRun(Uri.UnescapeDataString(route.Substring(5)))
            If record Is Nothing Then
                Reply(context, 404, "Run not found")
            Else
                Reply(context, 200, "<?xml version=""1.0""?>" & record.ToString(SaveOptions.DisableFormatting), "application/xml")
            End If
        ElseIf request.HttpMethod = "POST" AndAlso route = "observations" Then
            Dim body As String
            Using reader As New StreamReader(request.InputStream, request.ContentEncoding)
                body = reader.ReadToEnd()
            End Using
            Dim observation As XElement = XElement.Parse(body)
            File.AppendAllText(_observationsFile, body & Environment.NewLine)
            _orderNumber += 1
            Console.WriteLine("Observation #{0}: {1} {2}", _orderNumber, observation.Name.LocalName,
                              String.Join(" ", observation.Elements().Where(Function(e) Not e.HasElements).Select(Function(e) e.Name.LocalName & "=" & e.Value)))
            Reply(context, 200, _orderNumber.ToString())
        Else
            Reply(context, 404, "Not found")
        End If
    End Sub

    ''' <summary>The run's record built from its row in the data file (header names become the element names), or Nothing.</summary>
    Private Function FindRun(ByVal runNumber As String) As XElement
        Dim lines() As String = File.ReadAllLines(_runsFile)
        Dim header() As String = lines(0).Split(","c)
        For Each line As String In lines.Skip(1)
            Dim cells() As String = line.Split(","c)
            If cells.Length = header.Length AndAlso cells(0).Trim() = runNumber Then
                Return New XElement("CWSRFIDRecord", header.Select(Function(name, i) New XElement(name.Trim(), cells(i).Trim())))
            End If
        Next
        Return Nothing
    End Function

    Private Sub Reply(ByVal context As HttpListenerContext, ByVal status As Integer, ByVal body As String, Optional ByVal contentType As String = "text/plain")
        Dim bytes() As Byte = Encoding.UTF8.GetBytes(body)
        context.Response.StatusCode = status
        context.Response.ContentType = contentType & "; charset=utf-8"
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

End Module
