' Tests network connectivity from a Windows Form, in one of two modes chosen by the service combo
' box. For the combined data-services entry, it downloads and checks several fixed web service
' documents, then probes TCP ports 443, 28903 and 28906 on either the typed address or a fixed
' list of addresses. For any other entry, it makes a single TCP connect to the typed host and
' port. If that connect fails on a web port, it falls back to testing the system's default proxy.
' All work runs on the UI thread and appends its progress to tbResults, whose text and colour are
' the state every method shares.
#Region " Imports "

Imports System.Net
Imports System.Net.Sockets

#End Region ' Imports

Public Class NetworkConnectivityAssessorMainForm

#Region " constructor "

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
		InitializeMe()

	End Sub

#End Region ' constructor

#Region " constants "

	''' <summary>
	''' The change and click handlers compare these strings with cmbServices.Text, so a combo entry
	''' must equal one of them exactly to get its port preset or, for the combined data-services
	''' entry, the multi-service check.
	''' </summary>
	Private Const optService_HTTP As String = "HTTP -  Web Browsing"
	Private Const optService_HTTPS As String = "HTTPS - Secure Web Access"
	Private Const optService_FTP As String = "FTP - Web Access"
	Private Const optService_SMTP As String = "SMTP - Email Sending"
	Private Const optService_RDP As String = "Web Browser Client Access"
	Private Const optService_28903_443_80 As String = "Fabrikam Data Services"
	Private Const optService_28906  As String = "Fabrikam Analytic Services"
	Private Const optService_OTHER As String = "Other Services"

#End Region ' constants

#Region " private objects "

	''' <summary>
	''' Holds a host name and port pair, filled only from the default proxy's address so the proxy
	''' can be probed with SocketExists.
	''' </summary>
	Private Class saNetworkLocation
		Sub New(ByVal sAddress As String, ByVal iPort As Integer)
			Me.Address = sAddress
			Me.Port = iPort
		End Sub
		Public Property Address() As String
			Get
				Return myAddress
			End Get
			Set(ByVal Value As String)
				myAddress = Value
			End Set
		End Property
		Public Property Port() As Integer
			Get
				Return myPort
			End Get
			Set(ByVal Value As Integer)
				myPort = Value
			End Set
		End Property
		Private myAddress As String
		Private myPort As Integer
	End Class

#End Region ' private objects

#Region " initialize"

	''' <summary>
	''' When the combo holds this item, selecting it raises the combo's change events. Those lock
	''' the port box and check chkAllDomains, which in turn clears and disables the address box, so
	''' a fresh form starts in fixed-address sweep mode.
	''' </summary>
	Private Sub InitializeMe()
		'initialize
		cmbServices.SelectedItem = optService_28903_443_80

	End Sub

#End Region ' initialize

#Region " form methods "

	''' <summary>
	''' Known services get a fixed, read-only port. "Other Services", and any text that matches no
	''' constant, clear the box and unlock it for typing.
	''' </summary>
	Private Sub cmbServices_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbServices.SelectedValueChanged
		Dim sSelected As String

		sSelected = cmbServices.Text

		If sSelected = optService_HTTP Then
			tbPortNumber.Enabled = False
			tbPortNumber.ReadOnly = True
			tbPortNumber.Text = "80"

		ElseIf sSelected = optService_HTTPS Then
			tbPortNumber.Enabled = False
			tbPortNumber.ReadOnly = True
			tbPortNumber.Text = "443"

		ElseIf sSelected = optService_FTP Then
			tbPortNumber.Enabled = False
			tbPortNumber.ReadOnly = True
			tbPortNumber.Text = "21"

		ElseIf sSelected = optService_SMTP Then
			tbPortNumber.Enabled = False
			tbPortNumber.ReadOnly = True
			tbPortNumber.Text = "25"

		ElseIf sSelected = optService_RDP Then
			tbPortNumber.Enabled = False
			tbPortNumber.ReadOnly = True
			tbPortNumber.Text = "3389"

		ElseIf sSelected = optService_28903_443_80 Then
			tbPortNumber.Enabled = False
			tbPortNumber.ReadOnly = True
			' This text is descriptive rather than a number, which is fine because the click
			' handler's data-services branch never reads the port box.
			tbPortNumber.Text = "Port 80 data services, Port 443 or 28903 application data access, Port 28906 analytics"

		ElseIf sSelected = optService_OTHER Then
			tbPortNumber.Enabled = True
			tbPortNumber.ReadOnly = False
			tbPortNumber.Text = ""

		Else
			tbPortNumber.Enabled = True
			tbPortNumber.ReadOnly = False
			tbPortNumber.Text = ""
		End If

	End Sub

	''' <summary>
	''' The data-services entry runs the web service checks and then the data-port checks,
	''' collecting failures in bFailure. Any other entry parses the port and tries one direct
	''' connect, falling back to a proxy test for ports 21, 80 and 443.
	''' </summary>
	Private Sub btnEvaluateConnectivity_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEvaluateConnectivity.Click
		Dim sPayload As String = ""
		Dim sResults As String = ""
		Dim bFailure As Boolean = False
		Dim bSuccess As Boolean = False
		Dim bSuccessOverall As Boolean = True
		Dim sURL As String = ""
		Dim bSuccessNoData As Boolean = False
		Dim bServicesValidated As Boolean = False
		Dim bDataValidated As Boolean = False

		' set the cursor
		Me.Cursor = Cursors.WaitCursor
		tbResults.Text = ""

		If cmbServices.Text = optService_28903_443_80 Then

			tbResults.ForeColor = System.Drawing.Color.Blue

			tbResults.Text &= "Validating web services" & vbCrLf

			'********************************************************
			' validate web service availability
			'********************************************************
			Dim oWC As System.Net.WebClient

			' One WebClient serves all five requests, so anything set on it, such as the
			' credentials in step 5, stays for every later request until it is disposed below.
			oWC = New System.Net.WebClient()
			bSuccessOverall = True

			'*****************************************
			' 1. online form publishing service
			'*****************************************
			Try
				tbResults.Text &= vbCrLf & "Checking online form publishing service" & vbCrLf
				tbResults.Text &= "http://services.fabrikam.example/FileManagement/IOService.asmx" & vbCrLf

				sURL = "http://services.fabrikam.example/FileManagement/IOService.asmx?WSDL"
				' A check passes only if the response is non-empty and parses as XML. An empty
				' string throws "Document Empty" and malformed XML makes LoadXml throw, and both
				' land in the catch as a failure.
				sResults = oWC.DownloadString(sURL)

				If sResults <> "" Then
					Dim xml As System.Xml.XmlDocument
					xml = New System.Xml.XmlDocument()
					xml.LoadXml(sResults)
					xml = Nothing
				Else
					Throw New Exception("Document Empty")
				End If
				' Set by any single success, so after all five checks it tells "some failed" apart
				' from "all failed".
				bServicesValidated = True
				tbResults.Text &= "Successfully validated online form publishing service" & vbCrLf

			Catch ex As Exception
				bSuccessOverall = False
				bFailure = True
				tbResults.Text &= "Failed validating online form publishing service" & vbCrLf
				System.Diagnostics.Debug.WriteLine(ex.Message)
			End Try

			'*****************************************
			' 2. component upgrade service
			'*****************************************
			Try
				tbResults.Text &= vbCrLf & "Checking fabrikam component upgrade service" & vbCrLf
				tbResults.Text &= "http://www.fabrikamweb.example/SAUpgradeScript/SAUpgradeScript.asmx" & vbCrLf

				sURL = "http://www.fabrikamweb.example/SAUpgradeScript/SAUpgradeScript.asmx?WSDL"
				sResults = oWC.DownloadString(sURL)

				If sResults <> "" Then
					Dim xml As System.Xml.XmlDocument
					xml = New System.Xml.XmlDocument()
					xml.LoadXml(sResults)
					xml = Nothing
				Else
					Throw New Exception("Document Empty")
				End If
				bServicesValidated = True
				tbResults.Text &= "Successfully validated fabrikam component upgrade service" & vbCrLf

			Catch ex As Exception
				bSuccessOverall = False
				bFailure = True
				tbResults.Text &= "Failed validating fabrikam component upgrade service" & vbCrLf
				System.Diagnostics.Debug.WriteLine(ex.Message)
			End Try

			'*****************************************
			' 3. component download version assessor service
			'*****************************************
			Try
				tbResults.Text &= vbCrLf & "Checking library component download version assessor service" & vbCrLf
				tbResults.Text &= "http://www.fabrikamweb.example/fabrikamhost/saassemblyinfo/ioservice.asmx" & vbCrLf

				sURL = "http://www.fabrikamweb.example/fabrikamhost/saassemblyinfo/ioservice.asmx?WSDL"
				sResults = oWC.DownloadString(sURL)

				If sResults <> "" Then
					Dim xml As System.Xml.XmlDocument
					xml = New System.Xml.XmlDocument()
					xml.LoadXml(sResults)
					xml = Nothing
				Else
					Throw New Exception("Document Empty")
				End If
				bServicesValidated = True
				tbResults.Text &= "Successfully validated library component download version assessor service" & vbCrLf

			Catch ex As Exception
				bSuccessOverall = False
				bFailure = True
				tbResults.Text &= "Failed validating library component download version assessor service" & vbCrLf
				System.Diagnostics.Debug.WriteLine(ex.Message)
			End Try

			'*****************************************
			' 4. address hygiene service
			'*****************************************
			Try
				tbResults.Text &= vbCrLf & "Checking address hygiene service" & vbCrLf
				tbResults.Text &= "http://rightaddress.fabrikam.example/rightaddress.asmx" & vbCrLf

				sURL = "http://rightaddress.fabrikam.example/rightaddress.asmx?WSDL"
				sResults = oWC.DownloadString(sURL)

				If sResults <> "" Then
					Dim xml As System.Xml.XmlDocument
					xml = New System.Xml.XmlDocument()
					xml.LoadXml(sResults)
					xml = Nothing
				Else
					Throw New Exception("Document Empty")
				End If
				bServicesValidated = True
				tbResults.Text &= "Successfully validated address hygiene service" & vbCrLf

			Catch ex As Exception
				bSuccessOverall = False
				bFailure = True
				tbResults.Text &= "Failed validating address hygiene service" & vbCrLf
				System.Diagnostics.Debug.WriteLine(ex.Message)
			End Try

			'*****************************************
			' 5. reporting services
			'*****************************************
			Try
				tbResults.Text &= vbCrLf & "Checking reporting services" & vbCrLf
				tbResults.Text &= "https://rs014.reports.fabrikam.example/reportserver" & vbCrLf

				sURL = "https://rs014.reports.fabrikam.example/reportserver"
				' Credentials are attached to the shared WebClient only before this last request,
				' which goes over https. A check placed after it would send them too. The account
				' is read from the program's settings (ReportServerUser, ReportServerPassword).
				oWC.Credentials = New System.Net.NetworkCredential(System.Configuration.ConfigurationManager.AppSettings("ReportServerUser"), System.Configuration.ConfigurationManager.AppSettings("ReportServerPassword"))
				sResults = oWC.DownloadString(sURL)

				' validate the response - looking for
				' <title>Microsoft SQL Server Reporting Services</title>
				' <h1>Microsoft SQL Server Reporting Services</h1>
				If Not sResults.ToUpper.Contains("MICROSOFT SQL SERVER REPORTING SERVICES") Then
					' Uppercasing the response makes the banner match case-insensitive. A page
					' that downloads without the banner still counts as a failure.
					Throw New Exception("Invalid Document")
				End If
				bServicesValidated = True
				tbResults.Text &= "Successfully validated reporting services" & vbCrLf

			Catch ex As Exception
				bSuccessOverall = False
				bFailure = True
				tbResults.Text &= "Failed validating reporting services" & vbCrLf
				System.Diagnostics.Debug.WriteLine(ex.Message)
			End Try

			' Example: if only step 2 fails, bSuccessOverall is False and bServicesValidated is
			' True, so the message is "some". If all five fail, bServicesValidated stays False and
			' the message is "all".
			If bSuccessOverall Then
				tbResults.Text &= vbCrLf & "Successfully validated all web services" & vbCrLf
			Else
				If bServicesValidated Then
					tbResults.Text &= vbCrLf & "Failed validating some web services" & vbCrLf
				Else
					tbResults.Text &= vbCrLf & "Failed validating all web services" & vbCrLf
				End If
			End If

			' From here bSuccessOverall is overwritten by each data-port result, so the web
			' service outcome survives only through bFailure, which is never reset.
			If tbInternetAddress.Text <> "" Then
				sURL = tbInternetAddress.Text
				bSuccessOverall = ProcessDataServiceCheck(sURL)
				If Not bSuccessOverall Then bFailure = True
			Else
				' check the primary and extra addresses, then the reserved addresses

				sURL = "203.0.113.100"
				' Each address can block for up to about fifteen seconds (three ports at up to
				' five seconds each). DoEvents lets the new title paint before that wait.
				Me.Text = "Validating Address - " & sURL
				Windows.Forms.Application.DoEvents()
				bSuccessOverall = ProcessDataServiceCheck(sURL)
				If Not bSuccessOverall Then bFailure = True

				sURL = "203.0.113.107"
				Me.Text = "Validating Address - " & sURL
				Windows.Forms.Application.DoEvents()
				bSuccessOverall = ProcessDataServiceCheck(sURL)
				If Not bSuccessOverall Then bFailure = True

				' reserved addresses
				For i As Integer = 114 To 116
					' The last octet runs from 114 to 116, so the sweep checks five addresses in
					' all.
					sURL = "203.0.113." & i.ToString
					Me.Text = "Validating Address - " & sURL
					Windows.Forms.Application.DoEvents()
					bSuccessOverall = ProcessDataServiceCheck(sURL)
					If Not bSuccessOverall Then bFailure = True
				Next

				' The title is restored only in the sweep branch, because only that branch changes
				' it.
				Me.Text = "Network Connectivity Assessor"
			End If

			Try
				' Disposed only after the data-port checks, even though those checks don't use it.
				oWC.Dispose()
			Catch ex As Exception
				' fail silently
			End Try

			' One failed web service or one address with no open data port is enough to mark the
			' whole test as failed.
			If bFailure Then
				tbResults.ForeColor = System.Drawing.Color.Red
				MsgBox("Connectivity test failed", vbExclamation, "Network Assessor")
			Else
				tbResults.ForeColor = System.Drawing.Color.Blue
				MsgBox("Connectivity test successful", vbInformation, "Network Assessor")
			End If

			'********************************************************
			' validate web service availability - END
			'********************************************************

		Else
			' A port box that is empty or holds no whole number fails the check, as a closed port does.
			Dim iPort As Integer
			' OrElse skips the connect when the port doesn't parse. Because TryParse accepts
			' surrounding spaces, " 80" is tried directly, but if that fails it falls to Case Else
			' below, since the Select compares the raw text.
			If Not Integer.TryParse(tbPortNumber.Text, iPort) OrElse Not SocketExists(tbInternetAddress.Text, iPort) Then

				Select Case tbPortNumber.Text
					Case "21", _
						"80", _
						"443"
						' FTP, HTTP, HTTPS
						tbResults.Text &= "Checking for proxy server availability for web requests" & vbCrLf
						' Only the web ports get a second chance through a proxy. Any other port
						' that fails to connect goes straight to failure.
						If Not IsWebConnectionThroughProxyServer() Then
							' fail

							tbResults.Text &= "No detected proxy servers availabile" & vbCrLf
							tbResults.ForeColor = System.Drawing.Color.Red
							MsgBox("Connectivity test failed", vbExclamation, "Network Assessor")

						Else
							' proxy availability detected, check
							Dim saProxy As saNetworkLocation
							' The proxy address was just found non-null, so the Host and Port read
							' here come from the same default proxy.
							saProxy = GetProxyNetworkLocation()
							tbResults.Text &= "Proxy server detected at " & saProxy.Address & " on port " & saProxy.Port & vbCrLf

							tbResults.Text &= "Testing proxy server connectivity" & vbCrLf

							' Uses the overload that doesn't suppress highlights, so SocketExists
							' also sets the results colour itself before this branch sets it
							' again.
							If SocketExists(saProxy.Address, saProxy.Port) Then
								' proxy available
								tbResults.Text &= "Proxy server available to make web requests through" & vbCrLf
								tbResults.ForeColor = System.Drawing.Color.Blue
								MsgBox("Connectivity direct ip test failed but successful connection should be available through detected network proxy server", vbInformation, "Network Assessor")

							Else
								tbResults.Text &= "Proxy server unavailable to make requests through" & vbCrLf
								tbResults.ForeColor = System.Drawing.Color.Red
								MsgBox("Connectivity test failed", vbExclamation, "Network Assessor")

							End If

						End If

					Case Else
						' no current connection type for tests available
						tbResults.ForeColor = System.Drawing.Color.Red
						MsgBox("Connectivity test failed", vbExclamation, "Network Assessor")
				End Select

			Else
				tbResults.ForeColor = System.Drawing.Color.Blue
				MsgBox("Connectivity test successful", vbInformation, "Network Assessor")

			End If

		End If

		Me.Cursor = Cursors.Default

	End Sub

	''' <summary>
	''' Probes one address on 443, 28903 and 28906, appending a summary line. It returns False only
	''' when neither data port connects. The example: 443 closed and 28903 open reports "28903 only"
	''' and returns True.
	''' </summary>
	Private Function ProcessDataServiceCheck(ByVal sIP As String) As Boolean
		Dim bSuccess As Boolean = True
		Dim bDataComplete As Boolean = False
		Dim bData28XXXComplete As Boolean = False
		Dim bAnalyticsComplete As Boolean = False

		' An appSettings entry keyed by the address points its data-port checks at another host.
		Dim sHost As String = System.Configuration.ConfigurationManager.AppSettings(sIP)
		' The label still shows sIP, so the results name the requested address even when the
		' connect goes to the mapped host.
		If sHost Is Nothing Then sHost = sIP

		tbResults.Text &= vbCrLf & "Checking data services for " & sIP & vbCrLf

		tbResults.Text &= "Checking data services through port 443" & vbCrLf
		' Highlights are suppressed so that single port results don't recolour tbResults. The
		' caller sets the final colour from the returned flag.
		bDataComplete = SocketExists(sHost, 443, True)

		tbResults.Text &= "Checking data services through extended port 28903" & vbCrLf
		bData28XXXComplete = SocketExists(sHost, 28903, True)

		tbResults.Text &= "Checking analytic services through extended port 28906" & vbCrLf
		bAnalyticsComplete = SocketExists(sHost, 28906, True)

		If bDataComplete And bData28XXXComplete Then
			tbResults.Text &= "Data services available for " & sIP & " through port 443 and 28903. "
		Else
			If bDataComplete Then
				tbResults.Text &= "Data services available for " & sIP & " through port 443 only. "
			ElseIf bData28XXXComplete Then
				tbResults.Text &= "Data services available for " & sIP & " through extended port 28903 only. "
			Else
				tbResults.Text &= "Data services NOT AVAILABLE for " & sIP & " through port 443 or 28903. "
				bSuccess = False
			End If
		End If
		If bAnalyticsComplete Then
			tbResults.Text &= "Analytic services available through port 28906." & vbCrLf
		Else
			tbResults.Text &= "Analytic services not available." & vbCrLf
		End If

		' The success flag starts True and turns False only when neither port 443 nor 28903
		' connects, so one open data port is enough, and port 28906 never affects it.
		Return bSuccess

	End Function

	''' <summary>
	''' True when the system's default proxy has an address configured. Any exception while reading
	''' it counts as no proxy.
	''' </summary>
	Private Function IsWebConnectionThroughProxyServer() As Boolean
		Try
			Dim proxy As WebProxy
			proxy = WebProxy.GetDefaultProxy()

			If proxy.Address Is Nothing Then
				Return False
			Else
				Return True
			End If

		Catch ex As Exception
			Return False
		End Try

	End Function

	''' <summary>
	''' Returns Nothing if reading the default proxy throws. The click handler calls it only after
	''' IsWebConnectionThroughProxyServer returned True.
	''' </summary>
	Private Function GetProxyNetworkLocation() As saNetworkLocation
		Try
			Dim proxy As WebProxy
			proxy = WebProxy.GetDefaultProxy()

			Return New saNetworkLocation(proxy.Address.Host, proxy.Address.Port)

		Catch ex As Exception
			Return Nothing
		End Try

	End Function

	''' <summary>
	''' Builds an IPHostEntry without DNS when the text splits into exactly four dot-separated
	''' parts. Anything else returns Nothing, and the caller then does a DNS lookup.
	''' </summary>
	Private Function QuickHostEntryAsIpAddress(ByVal ipAddressOrName As String) As System.Net.IPHostEntry
		Dim b1, b2, b3, b4 As Byte
		Dim result As System.Net.IPHostEntry = Nothing

		' create manual entry only if an IP address was entered in the text box.
		If Not ipAddressOrName Is Nothing Then
			' A four-part name that isn't numeric, such as "a.b.c.d", or a part above 255, makes
			' CByte throw. SocketExists catches that like a failed Resolve and moves on to its
			' other lookups.
			Dim arrSplit() As String = ipAddressOrName.Split(New Char() {"."c})
			If arrSplit.Length = 4 Then
				b1 = CByte(arrSplit(0))
				b2 = CByte(arrSplit(1))
				b3 = CByte(arrSplit(2))
				b4 = CByte(arrSplit(3))
				result = New System.Net.IPHostEntry
				result.AddressList = New System.Net.IPAddress() {New System.Net.IPAddress(New Byte() {b1, b2, b3, b4})}
			End If
		End If
		Return result

	End Function

	''' <summary>
	''' Default overload: lets SocketExists colour tbResults blue or red according to the connect
	''' outcome.
	''' </summary>
	Private Function SocketExists(ByVal ipAddressOrName As String, ByVal Port As Integer) As Boolean
		Return SocketExists(ipAddressOrName, Port, False)
	End Function

	''' <summary>
	''' Resolves the host, then starts an asynchronous TCP connect and polls Connected for up to
	''' about five seconds. It returns True only when the connection is made, and it logs each step
	''' to tbResults.
	''' </summary>
	Private Function SocketExists(ByVal ipAddressOrName As String, ByVal Port As Integer, ByVal SuppressHighlights As Boolean) As Boolean
		Dim bAttemptSuccess As Boolean = False
		Dim socketComplete As Boolean = False
		Dim randomSocket As Socket
		Dim randomIP As System.Net.IPAddress
		Dim randomEndPoint As IPEndPoint
		Dim theHost As System.Net.IPHostEntry
		Dim DIAGNOSISMESSAGE As String

		Try
			tbResults.Text &= "Preparing socket request" & vbCrLf
			' The socket is IPv4 TCP, and the first address from the lookup is the one used to
			' connect.
			randomSocket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

			Try
				' if not an ip address, then perform dns lookup
				theHost = QuickHostEntryAsIpAddress(ipAddressOrName)

				If theHost Is Nothing Then
					' The message depends on whether the address box is empty, not on the
					' argument. During the fixed-address sweep it therefore omits the name.
					If tbInternetAddress.Text.Trim.Length = 0 Then
						tbResults.Text &= "Performing DNS lookup" & vbCrLf

					Else
						tbResults.Text &= "Performing DNS lookup on " & ipAddressOrName.Trim & vbCrLf

					End If
					' DNS is tried three ways in turn: Resolve, then GetHostByName, then
					' GetHostByAddress. Only if all three throw does the GetHostByName error
					' propagate to the outer catch.
					theHost = System.Net.Dns.Resolve(ipAddressOrName)
				End If

				If theHost.AddressList.Length > 0 Then
					tbResults.Text &= "Using IP address " & theHost.AddressList(0).ToString & vbCrLf
				Else
					tbResults.Text &= "No IP addresses returned" & theHost.AddressList(0).ToString & vbCrLf
				End If

			Catch ex As Exception
				DIAGNOSISMESSAGE &= "Error: " & ex.Message & vbCrLf
				If Not IsNothing(ex.InnerException) Then
					DIAGNOSISMESSAGE &= "Error, Inner: " & ex.InnerException.Message & vbCrLf
					If Not IsNothing(ex.InnerException.InnerException) Then
						DIAGNOSISMESSAGE &= "Error, Inner2: " & ex.InnerException.InnerException.Message & vbCrLf
					End If
				End If
				' issue with environments not using static ip
				Try
					tbResults.Text &= "DNS 'Resolve' method failed" & vbCrLf
					theHost = System.Net.Dns.GetHostByName(ipAddressOrName)
					If theHost.AddressList.Length > 0 Then
						tbResults.Text &= "Using IP address " & theHost.AddressList(0).ToString & vbCrLf
					Else
						tbResults.Text &= "No IP addresses returned" & theHost.AddressList(0).ToString & vbCrLf
					End If

				Catch ex2 As Exception
					DIAGNOSISMESSAGE &= "Error: " & ex2.Message & vbCrLf
					If Not IsNothing(ex2.InnerException) Then
						DIAGNOSISMESSAGE &= "Error, Inner: " & ex2.InnerException.Message & vbCrLf
						If Not IsNothing(ex2.InnerException.InnerException) Then
							DIAGNOSISMESSAGE &= "Error, Inner2: " & ex2.InnerException.InnerException.Message & vbCrLf
						End If
					End If

					' failure to resolve DNS, try again
					Try
						tbResults.Text &= "DNS 'GetHostByName' method failed" & vbCrLf
						theHost = System.Net.Dns.GetHostByAddress(ipAddressOrName)
						If theHost.AddressList.Length > 0 Then
							tbResults.Text &= "Using IP address " & theHost.AddressList(0).ToString & vbCrLf
						Else
							tbResults.Text &= "No IP addresses returned" & theHost.AddressList(0).ToString & vbCrLf
						End If

					Catch ex3 As Exception
						tbResults.Text &= "DNS 'GetHostByAddress' method failed" & vbCrLf
						' Rethrows the second lookup's error, which the outer catch reports as
						' "Connection FAILED" and returns False.
						Throw ex2
					End Try
				End Try

			End Try

			' An empty address list skips the connect and returns False.
			If theHost.AddressList.Length > 0 Then
				randomIP = theHost.AddressList(0)

				tbResults.Text &= "Setting end point for connection attempt" & vbCrLf
				randomEndPoint = New IPEndPoint(randomIP, Port)

				' timeouts of 1000 ms
				randomSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 1000)
				randomSocket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, 1000)
				randomSocket.SendTimeout = 1000
				randomSocket.ReceiveTimeout = 1000
				randomSocket.NoDelay = True

				' set connection attempt
				' wait for this socket connection to connect
				Try
					tbResults.Text &= "Attempting to connect to IP address " & randomIP.ToString & " on port " & Port.ToString & vbCrLf
					' No callback is passed, so the outcome is read by polling Connected after the
					' sleeps.
					randomSocket.BeginConnect(randomEndPoint, Nothing, Nothing)

					' A connect finishing within 500 ms returns early. Otherwise the total wait
					' reaches 500 + 4500 = 5000 ms before the port is judged closed.
					System.Threading.Thread.Sleep(500)

					If Not randomSocket.Connected Then
						System.Threading.Thread.Sleep(4500)
					End If

					If randomSocket.Connected Then
						' The probe only needs to know the connect succeeded, so the socket is
						' shut down and closed at once. Setting it to Nothing keeps the final
						' cleanup from closing it twice.
						randomSocket.Shutdown(SocketShutdown.Both)
						randomSocket.Close()
						randomSocket = Nothing

						socketComplete = True

						tbResults.Text &= "Connection successful" & vbCrLf
						tbResults.Text &= "Service available" & vbCrLf

						If Not SuppressHighlights Then
							tbResults.ForeColor = System.Drawing.Color.Blue
						End If

					Else
						Try
							If randomSocket.Connected Then randomSocket.Shutdown(SocketShutdown.Both)
							randomSocket.Close()
							randomSocket = Nothing

							socketComplete = True

						Catch ex As Exception
							' fail silently
						End Try

						' Whatever the block above sets, this exception reaches the catch below,
						' which sets socketComplete to False. A connect not made within the wait
						' therefore always returns False.
						Throw New Exception("Connection timeout")

					End If

				Catch ex As Exception
					socketComplete = False
					DIAGNOSISMESSAGE &= "Error: " & ex.Message & vbCrLf
					If Not IsNothing(ex.InnerException) Then
						DIAGNOSISMESSAGE &= "Error, Inner: " & ex.InnerException.Message & vbCrLf
						If Not IsNothing(ex.InnerException.InnerException) Then
							DIAGNOSISMESSAGE &= "Error, Inner2: " & ex.InnerException.InnerException.Message & vbCrLf
						End If
					End If

					tbResults.Text &= "Connection FAILED" & vbCrLf
					tbResults.Text &= "Service unavailable" & vbCrLf
					If Not SuppressHighlights Then
						tbResults.ForeColor = System.Drawing.Color.Red
					End If

				End Try

			Else
				socketComplete = False

			End If

		Catch ex As Exception
			' Reached when all three DNS lookups fail or when creating the socket throws. It
			' reports failure without changing the results colour.
			DIAGNOSISMESSAGE &= "Error: " & ex.Message & vbCrLf
			If Not IsNothing(ex.InnerException) Then
				DIAGNOSISMESSAGE &= "Error, Inner: " & ex.InnerException.Message & vbCrLf
				If Not IsNothing(ex.InnerException.InnerException) Then
					DIAGNOSISMESSAGE &= "Error, Inner2: " & ex.InnerException.InnerException.Message & vbCrLf
				End If
			End If

			' failing on a potential meaningless error!
			tbResults.Text &= "Connection FAILED" & vbCrLf
			tbResults.Text &= "Service unavailable" & vbCrLf
			socketComplete = False

		End Try

		' Closes any socket still held on failure paths. The success and timeout paths have
		' already set it to Nothing.
		Try
			If Not IsNothing(randomSocket) Then
				If randomSocket.Connected Then randomSocket.Shutdown(SocketShutdown.Both)
				randomSocket.Close()
				randomSocket = Nothing
			End If

		Catch ex As Exception
			randomSocket = Nothing

		End Try

		Return socketComplete
	End Function

	Private Sub btnCopyToClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCopyToClipboard.Click
		' Selects all the text so that Copy puts the whole results log on the clipboard, not just
		' a partial selection.
		tbResults.SelectAll()
		tbResults.Copy()
		MsgBox("Results copied to your clipboard", vbInformation, "Network Assessor")
	End Sub

	''' <summary>
	''' Requests the same WSDL documents plus one more and parses only the first response. Failures
	''' go only to debug output and nothing is written to the form.
	''' </summary>
	Private Sub btnTestAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim sResults As String = ""
		Dim sURL As String = ""

		System.Diagnostics.Debug.WriteLine("Network Availability: " & My.Computer.Network.IsAvailable)


		Dim oWC As System.Net.WebClient

		oWC = New System.Net.WebClient()

		Try
			sURL = "http://services.fabrikam.example/FileManagement/IOService.asmx?WSDL"
			sResults = oWC.DownloadString(sURL)
			If sResults <> "" Then
				Dim xml As System.Xml.XmlDocument
				xml = New System.Xml.XmlDocument()
				xml.LoadXml(sResults)
			Else
				Throw New Exception("Document Empty")
			End If

		Catch ex As Exception
			System.Diagnostics.Debug.WriteLine(ex.Message)
		End Try

		Try
			sURL = "http://www.fabrikamweb.example/SAUpgradeScript/SAUpgradeScript.asmx?WSDL"
			sResults = oWC.DownloadString(sURL)

		Catch ex As Exception
			System.Diagnostics.Debug.WriteLine(ex.Message)
		End Try

		Try
			sURL = "http://www.fabrikamweb.example/fabrikamhost/saassemblyinfo/ioservice.asmx?WSDL"
			sResults = oWC.DownloadString(sURL)

		Catch ex As Exception
			System.Diagnostics.Debug.WriteLine(ex.Message)
		End Try

		Try
			sURL = "http://rightaddress.fabrikam.example/rightaddress.asmx?WSDL"
			sResults = oWC.DownloadString(sURL)

		Catch ex As Exception
			System.Diagnostics.Debug.WriteLine(ex.Message)
		End Try

		Try
			sURL = "http://www.fabrikamweb.example/Check.asmx?WSDL"
			sResults = oWC.DownloadString(sURL)

		Catch ex As Exception
			System.Diagnostics.Debug.WriteLine(ex.Message)
		End Try

		System.Diagnostics.Debugger.Break()
	End Sub

	''' <summary>
	''' Only the data-services entry shows chkAllDomains, and it is checked on selection. Any other
	''' entry hides and unchecks it, which re-enables the address box through
	''' chkAllDomains_CheckedChanged.
	''' </summary>
	Private Sub cmbServices_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbServices.SelectedIndexChanged
		If cmbServices.Text = optService_28903_443_80 Then
			chkAllDomains.Visible = True
			chkAllDomains.Checked = True
		Else
			chkAllDomains.Visible = False
			chkAllDomains.Checked = False
		End If

	End Sub

	''' <summary>
	''' Checking clears and locks the address box, and an empty address makes the evaluate button
	''' sweep the fixed address list. Unchecking only unlocks the box and doesn't restore any
	''' earlier text.
	''' </summary>
	Private Sub chkAllDomains_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAllDomains.CheckedChanged
		If chkAllDomains.Checked Then
			tbInternetAddress.Text = ""
			tbInternetAddress.Enabled = False
		Else
			tbInternetAddress.Enabled = True
		End If

	End Sub

#End Region ' form methods

End Class
