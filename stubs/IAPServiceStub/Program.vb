' STAND-IN: a small replacement for the licensing and update SOAP service (SS, RL, VL, UL) that
' src/Alberix/IAP/Reference.vb calls, which cannot be had here. It is a licence server's stand-in,
' so it always refuses a licence: RL registers no key and VL knows no licence. It does the real
' work for the rest: its clock as the service date, and the update list and files of its folder.
'
' Start: mono IAPServiceStub.exe [port] [updates folder] [mandatory]   (port 58083, folder "updates")
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

''' <summary>
''' Main reads the port, the updates folder and the mandatory flag into module fields before the
''' listener starts, then hands each request to the thread pool, where Answer routes it by path.
''' Names under updates/ are served as files from the folder, a POST to IAPService.asmx goes to
''' Soap, any other method there gets a small HTML page, and any other path gets 404. Soap checks
''' that the envelope body holds an element named after the last segment of SOAPAction, picks the
''' result by the full action and wraps it in a Response element, writing DataSet results as schema
''' plus diffgram. An exception on this path becomes a SOAP fault with status 500.
''' </summary>
Public Module Program

    Private Const ServiceNamespace As String = "http://tempuri.org/"
    Private Const Root As String = "/Alberix.IAPService/"

    Private updatesFolder As String
    Private mandatory As Boolean

    Public Sub Main(args() As String)
        Dim port As Integer = If(args.Length > 0, Integer.Parse(args(0)), 58083)
        updatesFolder = Path.GetFullPath(If(args.Length > 1, args(1), "updates"))
        mandatory = args.Length > 2 AndAlso args(2) = "mandatory"

        Dim listener As New HttpListener
        listener.Prefixes.Add(String.Format("http://+:{0}{1}", port, Root))
        listener.Start()
        Console.WriteLine("IAP service stand-in on port {0}, updates from {1}{2}", port, updatesFolder, If(mandatory, " (mandatory)", ""))
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(AddressOf Answer, context)
        Loop
    End Sub

    Private Sub Answer(state As Object)
        Dim context As HttpListenerContext = CType(state, HttpListenerContext)
        Dim request As HttpListenerRequest = context.Request
        Dim path As String = Uri.UnescapeDataString(request.Url.AbsolutePath)
        Console.WriteLine("{0} {1} {2}", request.HttpMethod, path, request.Headers("SOAPAction"))
        Try
            If path.StartsWith(Root & "updates/", StringComparison.OrdinalIgnoreCase) Then
                SendFile(context, path.Substring((Root & "updates/").Length))
            ElseIf Not path.Equals(Root & "IAPService.asmx", StringComparison.OrdinalIgnoreCase) Then
                Send(context, 404, "text/plain", "Not found")
            ElseIf request.HttpMethod = "POST" Then
                Dim body As String = Soap(request)
                Send(context, 200, "text/xml; charset=utf-8", Envelope(body))
            Else
                Send(context, 200, "text/html", "<html><body>IAPService: SS, RL, VL, UL</body></html>")
            End If
        Catch ex As Exception
            Dim fault As String = "<soap:Fault><faultcode>soap:Client</faultcode><faultstring>" &
                                  Global.System.Security.SecurityElement.Escape(ex.Message) & "</faultstring></soap:Fault>"
            Send(context, 500, "text/xml; charset=utf-8", Envelope(fault))
        End Try
    End Sub

    ''' <summary>Reads the request envelope and returns the body of the answer to its action.</summary>
    Private Function Soap(request As HttpListenerRequest) As String
        Dim action As String = (If(request.Headers("SOAPAction"), "")).Trim(""""c)
        Dim name As String = action.Substring(action.LastIndexOf("/"c) + 1)
        Dim doc As New XmlDocument
        Using reader As New StreamReader(request.InputStream, Encoding.UTF8)
            doc.LoadXml(reader.ReadToEnd())
        End Using
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        ns.AddNamespace("s", "http://schemas.xmlsoap.org/soap/envelope/")
        ns.AddNamespace("t", ServiceNamespace)
        If doc.SelectSingleNode("/s:Envelope/s:Body/t:" & name, ns) Is Nothing Then
            Throw New ArgumentException("No " & name & " call in the request body")
        End If

        Dim result As String
        Select Case action
            Case ServiceNamespace & "SS"
                result = "true"
            Case ServiceNamespace & "RL"
                result = ""
            Case ServiceNamespace & "VL"
                result = DataSetXml(LicenceTables())
            Case ServiceNamespace & "UL"
                result = DataSetXml(UpdateTables(request.Url))
            Case Else
                Throw New ArgumentException("Unknown SOAPAction " & action)
        End Select
        Return String.Format("<{0}Response xmlns=""{1}""><{0}Result>{2}</{0}Result></{0}Response>", name, ServiceNamespace, result)
    End Function

    ''' <summary>
    ''' The four tables of a licence check: the licence, its machines and this machine (no row: no
    ''' licence is known), then the configuration with the service date.
    ''' </summary>
    Private Function LicenceTables() As DataSet
        Dim ds As New DataSet("VL")
        NewTable(ds, "LICENSE", "ACTIVE", "EXPIRES_ON", "DEMO", "DEMO_END_ON", "UPDATABLE", "UPDATABLE_UNTIL")
        NewTable(ds, "LICENSEMACHINES", "ACTIVE", "UPDATABLE")
        NewTable(ds, "MACHINE", "ACTIVE", "UPDATABLE")
        NewTable(ds, "CONFIG", "SERVICEDATE", "MACHINECOUNT", "MAXMACHINES").Rows.Add(Now.ToString("s"), "0", "0")
        Return ds
    End Function

    ''' <summary>One package row and one row for each file of the updates folder.</summary>
    Private Function UpdateTables(requestUrl As Uri) As DataSet
        Dim ds As New DataSet("UL")
        Dim files() As String = If(Directory.Exists(updatesFolder),
                                   Directory.GetFiles(updatesFolder, "*", SearchOption.AllDirectories), New String() {})
        Array.Sort(files, StringComparer.Ordinal)
        Dim newest As Date = If(files.Length > 0, files.Max(Function(f) File.GetLastWriteTime(f)), Date.MinValue)
        NewTable(ds, "PACKAGE", "PACKAGEID", "TITLE", "ACTIVE", "MANDATORY", "FEATURES").Rows.Add(
            newest.ToString("yyyyMMddHHmmss"), IO.Path.GetFileName(updatesFolder), "true", mandatory.ToString().ToLower(),
            String.Format("{0} files", files.Length))

        Dim table As DataTable = NewTable(ds, "FILES", "FILEID", "FILEDATE", "LOCALPATH", "REPOSITORY", "CHECKSUM")
        For i As Integer = 0 To files.Length - 1
            Dim relative() As String = files(i).Substring(updatesFolder.Length + 1).Split(IO.Path.DirectorySeparatorChar)
            Dim url As String = String.Format("http://{0}{1}updates/{2}", requestUrl.Authority, Root,
                                              String.Join("/", relative.Select(Function(p) Uri.EscapeDataString(p))))
            table.Rows.Add((i + 1).ToString(), File.GetLastWriteTime(files(i)).ToString("s"), String.Join("\", relative), url, Checksum(files(i)))
        Next
        Return ds
    End Function

    Private Function NewTable(ds As DataSet, name As String, ParamArray columns() As String) As DataTable
        Dim table As DataTable = ds.Tables.Add(name)
        For Each c As String In columns
            table.Columns.Add(c, GetType(String))
        Next
        Return table
    End Function

    ''' <summary>
    ''' A DataSet result: its schema followed by its diffgram, whose tables are in no namespace
    ''' inside the answer's default one.
    ''' </summary>
    Private Function DataSetXml(ds As DataSet) As String
        Using schema As New StringWriter, data As New StringWriter
            ds.WriteXmlSchema(schema)
            ds.WriteXml(data, XmlWriteMode.DiffGram)
            Return WithoutDeclaration(schema.ToString()) & WithoutDeclaration(data.ToString()).Replace("<diffgr:diffgram ", "<diffgr:diffgram xmlns="""" ")
        End Using
    End Function

    Private Function WithoutDeclaration(xml As String) As String
        Return If(xml.StartsWith("<?xml"), xml.Substring(xml.IndexOf("?>") + 2), xml)
    End Function

    ''' <summary>The file's HMAC-SHA1 under a key of four zero bytes, in Base64, as the client computes it.</summary>
    Private Function Checksum(filename As String) As String
        Using fs As New FileStream(filename, FileMode.Open, FileAccess.Read), hmac As New HMACSHA1(New Byte(3) {}, True)
            Return Convert.ToBase64String(hmac.ComputeHash(fs))
        End Using
    End Function

    Private Sub SendFile(context As HttpListenerContext, relative As String)
        Dim full As String = IO.Path.GetFullPath(IO.Path.Combine(updatesFolder, relative))
        If full.StartsWith(updatesFolder & IO.Path.DirectorySeparatorChar) AndAlso File.Exists(full) Then
            Send(context, 200, "application/octet-stream", File.ReadAllBytes(full))
        Else
            Send(context, 404, "text/plain", "Not found")
        End If
    End Sub

    Private Function Envelope(body As String) As String
        Return "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"" " &
               "xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema""><soap:Body>" &
               body & "</soap:Body></soap:Envelope>"
    End Function

    Private Sub Send(context As HttpListenerContext, status As Integer, contentType As String, text As String)
        Send(context, status, contentType, Encoding.UTF8.GetBytes(text))
    End Sub

    Private Sub Send(context As HttpListenerContext, status As Integer, contentType As String, bytes() As Byte)
        Try
            context.Response.StatusCode = status
            context.Response.ContentType = contentType
            context.Response.ContentLength64 = bytes.Length
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        Catch ex As Exception
            Console.WriteLine("answer not sent: " & ex.Message)
        End Try
    End Sub

End Module
