''' <summary>
''' A stand-in for the Fabrikam servers, which this network does not have; it is not the real
''' services. An HTTP server that the program reaches as its proxy answers for the five web services
''' that the form checks (the report server only over https, through a tunnel), and TCP listeners
''' that accept and close stand for the Fabrikam data hosts. Arguments: http=HOST:PORT for the proxy,
''' tls=FILE for the report server's certificate (a PKCS#12 file, made by stubs/certificate),
''' HOST:PORT for each data-host port, and omit=TEXT to leave out the services whose address holds TEXT.
''' </summary>
Public Module FabrikamStandIn

	Private ReadOnly Services As String() = {
		"http://services.fabrikam.example/FileManagement/IOService.asmx",
		"http://www.fabrikamweb.example/SAUpgradeScript/SAUpgradeScript.asmx",
		"http://www.fabrikamweb.example/fabrikamhost/saassemblyinfo/ioservice.asmx",
		"http://rightaddress.fabrikam.example/rightaddress.asmx",
		"https://rs014.reports.fabrikam.example/reportserver"}

	Private Const ReportServerUser As String = "Reporting Services"

	Public Sub Main(ByVal args As String())
		Start(args)
		Console.WriteLine("Fabrikam stand-in listening: " & String.Join(" ", args))
		Threading.Thread.Sleep(Threading.Timeout.Infinite)
	End Sub

	''' <summary>
	''' This opens every listener that the arguments name and returns them, so a caller can stop them.
	''' </summary>
	Public Function Start(ByVal args As String()) As List(Of TcpListener)
		Dim omitted As List(Of String) = args.Where(Function(a) a.StartsWith("omit=")).Select(Function(a) a.Substring(5)).ToList()
		Dim certificate As X509Certificate2 = args.Where(Function(a) a.StartsWith("tls=")).Select(Function(a) New X509Certificate2(a.Substring(4), "")).FirstOrDefault()
		Dim listeners As New List(Of TcpListener)

		For Each arg As String In args.Where(Function(a) Not a.StartsWith("omit=") AndAlso Not a.StartsWith("tls="))
			Dim web As Boolean = arg.StartsWith("http=")
			Dim parts() As String = arg.Substring(If(web, 5, 0)).Split(":"c)
			Dim listener As New TcpListener(IPAddress.Parse(parts(0)), CInt(parts(1)))
			listener.Start()
			listeners.Add(listener)
			Dim worker As New Threading.Thread(Sub() Serve(listener, web, omitted, certificate))
			worker.IsBackground = True
			worker.Start()
		Next
		Return listeners
	End Function

	Private Sub Serve(ByVal listener As TcpListener, ByVal web As Boolean, ByVal omitted As List(Of String), ByVal certificate As X509Certificate2)
		Do
			Dim client As TcpClient
			Try
				client = listener.AcceptTcpClient()
			Catch ex As Exception
				' the listener was stopped
				Return
			End Try
			Try
				If web Then Answer(client.GetStream(), omitted, certificate, "http://")
			Catch ex As Exception
				' the caller hung up, or refused the certificate
			End Try
			client.Close()
		Loop
	End Sub

	''' <summary>
	''' This reads one request, sent through a proxy (an absolute address) or directly (a path and a
	''' Host header), and writes the answer for the service that it names. A CONNECT request opens a
	''' tunnel, in which the stand-in answers as the https server itself.
	''' </summary>
	Private Sub Answer(ByVal stream As Stream, ByVal omitted As List(Of String), ByVal certificate As X509Certificate2, ByVal scheme As String)
		Dim reader As New StreamReader(stream, Encoding.ASCII)
		Dim request As String = reader.ReadLine()
		' A bare connection test sends nothing.
		If request Is Nothing Then Return
		Dim target As String = request.Split(" "c)(1)
		Dim host As String = ""
		Dim user As String = Nothing
		Dim line As String = reader.ReadLine()
		Do While Not String.IsNullOrEmpty(line)
			Dim name As String = line.Substring(0, line.IndexOf(":"c)).ToLowerInvariant()
			Dim value As String = line.Substring(line.IndexOf(":"c) + 1).Trim()
			If name = "host" Then host = value
			If name = "authorization" AndAlso value.StartsWith("Basic ") Then
				user = Encoding.UTF8.GetString(Convert.FromBase64String(value.Substring(6))).Split(":"c)(0)
			End If
			line = reader.ReadLine()
		Loop
		If request.StartsWith("CONNECT ") AndAlso certificate IsNot Nothing Then
			Dim established() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
			stream.Write(established, 0, established.Length)
			Dim tls As New SslStream(stream)
			tls.AuthenticateAsServer(certificate)
			Answer(tls, omitted, Nothing, "https://")
			Return
		End If
		Dim address As String = If(target.StartsWith("http://"), target, scheme & host & target)

		Dim service As String = Services.FirstOrDefault(Function(s) String.Equals(If(s.EndsWith(".asmx"), s & "?WSDL", s), address, StringComparison.OrdinalIgnoreCase))
		If service Is Nothing OrElse omitted.Any(Function(o) service.Contains(o)) Then
			Reply(stream, "404 Not Found", "text/plain", "Not found", "")
		ElseIf service.EndsWith(".asmx") Then
			Reply(stream, "200 OK", "text/xml; charset=utf-8", Wsdl(service), "")
		ElseIf user <> ReportServerUser Then
			Reply(stream, "401 Unauthorized", "text/plain", "Unauthorized", "WWW-Authenticate: Basic realm=""reportserver""" & vbCrLf)
		Else
			Reply(stream, "200 OK", "text/html; charset=utf-8", "<html><head><title>Microsoft SQL Server Reporting Services</title></head><body><h1>Microsoft SQL Server Reporting Services</h1></body></html>", "")
		End If
	End Sub

	''' <summary>
	''' This builds a WSDL document for the service, named after its .asmx file.
	''' </summary>
	Private Function Wsdl(ByVal service As String) As String
		Dim name As String = Path.GetFileNameWithoutExtension(service)
		Return "<?xml version=""1.0"" encoding=""utf-8""?>" & vbCrLf &
			"<wsdl:definitions xmlns:wsdl=""http://schemas.xmlsoap.org/wsdl/"" xmlns:soap=""http://schemas.xmlsoap.org/wsdl/soap/"" xmlns:tns=""http://tempuri.org/"" targetNamespace=""http://tempuri.org/"" name=""" & name & """>" & vbCrLf &
			"  <wsdl:service name=""" & name & """>" & vbCrLf &
			"    <wsdl:port name=""" & name & "Soap"" binding=""tns:" & name & "Soap""><soap:address location=""" & service & """ /></wsdl:port>" & vbCrLf &
			"  </wsdl:service>" & vbCrLf &
			"</wsdl:definitions>" & vbCrLf
	End Function

	Private Sub Reply(ByVal stream As Stream, ByVal status As String, ByVal contentType As String, ByVal body As String, ByVal extraHeaders As String)
		Dim content() As Byte = Encoding.UTF8.GetBytes(body)
		Dim head() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: " & contentType & vbCrLf & "Content-Length: " & content.Length & vbCrLf & extraHeaders & "Connection: close" & vbCrLf & vbCrLf)
		stream.Write(head, 0, head.Length)
		stream.Write(content, 0, content.Length)
	End Sub

End Module
