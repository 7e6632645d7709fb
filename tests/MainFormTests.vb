''' <summary>
''' Each test opens the main form as the program does and works it through its controls. The web
''' services go through the Fabrikam stand-in as the proxy, and the fixed data addresses are pointed
''' at its loopback hosts by this project's config (stubs/SANetworkAssessor.exe.config).
''' </summary>
Public Class MainFormTests

	Private Const StandInProxy As String = "127.0.0.1:18080"
	' The report server's certificate, which tests/run makes (stubs/certificate) and has Mono trust.
	Private Shared ReadOnly StandInWeb As String() = {"http=" & StandInProxy, "tls=" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/bin/tls/reportserver.pfx")}
	Private Shared ReadOnly DataHosts As String() = {"127.0.0.100:443", "127.0.0.100:28903", "127.0.0.100:28906", "127.0.0.107:443", "127.0.0.114:28903", "127.0.0.116:443", "127.0.0.116:28903"}

	''' <summary>
	''' Runs once, before the first test. WebPortWithoutAProxyFails clears the variable and puts
	''' this same value back afterwards.
	''' </summary>
	Shared Sub New()
		' WebClient reads its default proxy once, so it is set before any check runs.
		Environment.SetEnvironmentVariable("http_proxy", "http://" & StandInProxy)
	End Sub

	''' <summary>
	''' This makes the form as the program's start does, through My.Application's OnCreateMainForm.
	''' </summary>
	Private Shared Function OpenForm() As Form
		' MyApplication is not public in the program's assembly, so it is fetched by name and
		' built with nonPublic set to True. OnCreateMainForm assigns MainForm, which is then read
		' back.
		Dim start As Type = GetType(NetworkConnectivityAssessorMainForm).Assembly.GetType("SANetworkAssessor.My.MyApplication")
		Dim application As Object = Activator.CreateInstance(start, True)
		start.GetMethod("OnCreateMainForm", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(application, Nothing)
		Dim form As Form = CType(start.GetProperty("MainForm", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(application), Form)
		' Showing the form puts it in Application.OpenForms, which ClickAndCloseMessage relies on
		' to tell the main form from a message box.
		form.Show()
		Return form
	End Function

	''' <summary>
	''' Looks only at the form's own Controls collection by name, so a control nested in a container
	''' is not found and the result is Nothing.
	''' </summary>
	Private Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
		Return CType(form.Controls(name), T)
	End Function

	''' <summary>
	''' This clicks the button, closes the message box that the click opens and returns its message.
	''' </summary>
	Private Shared Function ClickAndCloseMessage(ByVal form As Form, ByVal button As String) As String
		' Stays Nothing if no other form opens before the click returns.
		Dim message As String = Nothing
		' This is the Windows Forms timer, which ticks on the UI thread. PerformClick blocks while
		' the modal message box runs, and the box's message loop lets the tick fire and close it.
		Dim closer As New Timer With {.Interval = 100}
		AddHandler closer.Tick, Sub()
									For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToList()
										' Reads the box's text from its private field msgbox_text
										' by reflection, so this depends on the Windows Forms
										' implementation in use. If several boxes are open, the
										' last one read wins.
										message = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
										box.Close()
									Next
								End Sub
		closer.Start()
		Find(Of Button)(form, button).PerformClick()
		closer.Dispose()
		Return message
	End Function

	''' <summary>
	''' Selecting the service first lets the form set the port and lock it. A port is typed only
	''' when one is given, so fixed services keep their own port.
	''' </summary>
	Private Shared Function CheckHost(ByVal form As Form, ByVal service As String, ByVal host As String, Optional ByVal port As String = Nothing) As String
		Find(Of ComboBox)(form, "cmbServices").SelectedItem = service
		Find(Of TextBox)(form, "tbInternetAddress").Text = host
		If port IsNot Nothing Then Find(Of TextBox)(form, "tbPortNumber").Text = port
		Return ClickAndCloseMessage(form, "btnEvaluateConnectivity")
	End Function

	''' <summary>
	''' Binding port 0 lets the system pick a free port. Stopping the listener at once leaves a port
	''' with nothing listening on it.
	''' </summary>
	Private Shared Function ClosedPort() As Integer
		Dim listener As New TcpListener(IPAddress.Loopback, 0)
		listener.Start()
		ClosedPort = CType(listener.LocalEndpoint, IPEndPoint).Port
		listener.Stop()
	End Function

	''' <summary>
	''' The listeners are stopped in Finally so that a failed assertion does not leave ports bound
	''' for later tests. Each Serve thread returns once AcceptTcpClient throws after Stop.
	''' </summary>
	Private Shared Sub WithStandIn(ByVal args As String(), ByVal body As Action)
		Dim listeners As List(Of TcpListener) = FabrikamStandIn.FabrikamStandIn.Start(args)
		Try
			body()
		Finally
			listeners.ForEach(Sub(l) l.Stop())
		End Try
	End Sub

	' Job 1
	<Fact>
	Public Sub StartsOnDataServicesWithTheAddressBoxCleared()
		Using form As Form = OpenForm()
			Assert.Equal("Network Connectivity Assessor", form.Text)
			Assert.Equal("Fabrikam Data Services", Find(Of ComboBox)(form, "cmbServices").Text)
			Assert.StartsWith("Port 80 data services", Find(Of TextBox)(form, "tbPortNumber").Text)
			Assert.True(Find(Of TextBox)(form, "tbPortNumber").ReadOnly)
			Assert.True(Find(Of CheckBox)(form, "chkAllDomains").Visible)
			Assert.True(Find(Of CheckBox)(form, "chkAllDomains").Checked)
			Assert.Equal("", Find(Of TextBox)(form, "tbInternetAddress").Text)
			Assert.False(Find(Of TextBox)(form, "tbInternetAddress").Enabled)
		End Using
	End Sub

	' Job 2
	<Fact>
	Public Sub EachServiceSetsAndLocksItsPort()
		Using form As Form = OpenForm()
			Dim services As ComboBox = Find(Of ComboBox)(form, "cmbServices")
			Dim port As TextBox = Find(Of TextBox)(form, "tbPortNumber")
			' The index order follows the combo box. Index 5, Fabrikam Data Services, shows a
			' description instead of a number, and index 6, Other Services, is blank and is the
			' only editable one (i < 6).
			Dim expected As String() = {"80", "443", "21", "25", "3389", "Port 80 data services, Port 443 or 28903 application data access, Port 28906 analytics", ""}
			For i As Integer = 0 To expected.Length - 1
				services.SelectedIndex = i
				Assert.Equal(expected(i), port.Text)
				Assert.Equal(i < 6, port.ReadOnly)
			Next
			Assert.Equal("Other Services", services.Text)
		End Using
	End Sub

	' Job 3
	<Fact>
	Public Sub AddressChoiceFollowsTheCheckBoxAndTheService()
		Using form As Form = OpenForm()
			Dim allDomains As CheckBox = Find(Of CheckBox)(form, "chkAllDomains")
			Dim address As TextBox = Find(Of TextBox)(form, "tbInternetAddress")
			allDomains.Checked = False
			Assert.True(address.Enabled)
			address.Text = "127.0.0.1"
			allDomains.Checked = True
			Assert.Equal("", address.Text)
			Assert.False(address.Enabled)
			Find(Of ComboBox)(form, "cmbServices").SelectedItem = "HTTP -  Web Browsing"
			Assert.False(allDomains.Visible)
			Assert.False(allDomains.Checked)
			Assert.True(address.Enabled)
		End Using
	End Sub

	' Job 4
	<Fact>
	Public Sub OpenPortConnects()
		' The connection completes into the listener's backlog without AcceptTcpClient ever being
		' called, which is enough for the check to pass.
		Dim listener As New TcpListener(IPAddress.Loopback, 0)
		listener.Start()
		Using form As Form = OpenForm()
			Dim message As String = CheckHost(form, "Other Services", "127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port.ToString)
			listener.Stop()
			Assert.Equal("Connectivity test successful", message)
			Assert.EndsWith("Connection successful" & vbCrLf & "Service available" & vbCrLf, Find(Of TextBox)(form, "tbResults").Text)
			Assert.Equal(Drawing.Color.Blue, Find(Of TextBox)(form, "tbResults").ForeColor)
		End Using
	End Sub

	''' <summary>
	''' Uses Other Services so that no proxy fallback runs, which is why the log must not mention a
	''' proxy.
	''' </summary>
	<Fact>
	Public Sub ClosedPortFails()
		Using form As Form = OpenForm()
			Dim message As String = CheckHost(form, "Other Services", "127.0.0.1", ClosedPort().ToString)
			Assert.Equal("Connectivity test failed", message)
			Assert.Contains("Connection FAILED", Find(Of TextBox)(form, "tbResults").Text)
			Assert.DoesNotContain("proxy", Find(Of TextBox)(form, "tbResults").Text)
			Assert.Equal(Drawing.Color.Red, Find(Of TextBox)(form, "tbResults").ForeColor)
			' An empty port box fails the same way.
			Assert.Equal("Connectivity test failed", CheckHost(form, "Other Services", "127.0.0.1", ""))
			' The wait cursor must be restored even after a failed check.
			Assert.Equal(Cursors.Default, form.Cursor)
		End Using
	End Sub

	''' <summary>
	''' The .invalid name never resolves, so all three DNS methods must log a failure before the
	''' connection is tried.
	''' </summary>
	<Fact>
	Public Sub UnresolvedNameGoesDownTheDnsFallBacksAndFails()
		Using form As Form = OpenForm()
			Dim message As String = CheckHost(form, "Other Services", "no-such-host.invalid", "443")
			Dim log As String = Find(Of TextBox)(form, "tbResults").Text
			Assert.Equal("Connectivity test failed", message)
			Assert.Contains("DNS 'Resolve' method failed", log)
			Assert.Contains("DNS 'GetHostByName' method failed", log)
			Assert.Contains("DNS 'GetHostByAddress' method failed", log)
			Assert.Contains("Connection FAILED", log)
		End Using
	End Sub

	<Fact>
	Public Sub WebPortWithoutAProxyFails()
		' Cleared before the form is made so that no proxy is detected. The Finally block restores
		' it for the tests that follow.
		Environment.SetEnvironmentVariable("http_proxy", Nothing)
		Try
			Using form As Form = OpenForm()
				Dim message As String = CheckHost(form, "HTTP -  Web Browsing", "127.0.0.1")
				Assert.Equal("Connectivity test failed", message)
				Assert.EndsWith("No detected proxy servers availabile" & vbCrLf, Find(Of TextBox)(form, "tbResults").Text)
			End Using
		Finally
			Environment.SetEnvironmentVariable("http_proxy", "http://" & StandInProxy)
		End Try
	End Sub

	<Theory>
	<InlineData(True, "Proxy server available to make web requests through", "Connectivity direct ip test failed but successful connection should be available through detected network proxy server")>
	<InlineData(False, "Proxy server unavailable to make requests through", "Connectivity test failed")>
	Public Sub WebPortFailureTestsTheDetectedProxy(ByVal proxyUp As Boolean, ByVal lastLine As String, ByVal expectedMessage As String)
		' When proxyUp is False, no listener runs on 18080, but http_proxy still names it. The
		' proxy is therefore detected but cannot be reached.
		WithStandIn(If(proxyUp, {"http=" & StandInProxy}, {}),
			Sub()
				Using form As Form = OpenForm()
					Dim message As String = CheckHost(form, "HTTP -  Web Browsing", "127.0.0.1")
					Dim log As String = Find(Of TextBox)(form, "tbResults").Text
					Assert.Equal(expectedMessage, message)
					Assert.Contains("Proxy server detected at 127.0.0.1 on port 18080", log)
					Assert.EndsWith(lastLine & vbCrLf, log)
				End Using
			End Sub)
	End Sub

	' Job 5
	<Theory>
	<InlineData("", "Successfully validated all web services", "Connectivity test successful")>
	<InlineData("omit=rightaddress", "Failed validating some web services", "Connectivity test failed")>
	<InlineData(Nothing, "Failed validating all web services", "Connectivity test failed")>
	Public Sub DataServicesValidateTheWebServicesAndATypedAddress(ByVal standIn As String, ByVal servicesLine As String, ByVal expectedMessage As String)
		Dim args As String() = If(standIn Is Nothing, DataHosts, DataHosts.Concat(StandInWeb).Concat({standIn}).Where(Function(a) a <> "").ToArray())
		WithStandIn(args,
			Sub()
				Using form As Form = OpenForm()
					' Unchecking the box enables the address field so a single address can be
					' typed.
					Find(Of CheckBox)(form, "chkAllDomains").Checked = False
					Dim message As String = CheckHost(form, "Fabrikam Data Services", "127.0.0.100")
					Dim log As String = Find(Of TextBox)(form, "tbResults").Text
					Assert.Equal(expectedMessage, message)
					Assert.Contains(vbCrLf & servicesLine & vbCrLf, log)
					Assert.Contains("Data services available for 127.0.0.100 through port 443 and 28903. Analytic services available through port 28906.", log)
					Assert.Equal(If(expectedMessage = "Connectivity test successful", Drawing.Color.Blue, Drawing.Color.Red), Find(Of TextBox)(form, "tbResults").ForeColor)
				End Using
			End Sub)
	End Sub

	<Fact>
	Public Sub EmptyAddressChecksEachFixedAddressThroughItsSetting()
		WithStandIn(DataHosts.Concat(StandInWeb).ToArray(),
			Sub()
				Using form As Form = OpenForm()
					Dim titles As New List(Of String)
					' Collects each caption the form shows while checking, to confirm the order of
					' the fixed addresses and that the title is restored at the end.
					AddHandler form.TextChanged, Sub() titles.Add(form.Text)
					Dim message As String = ClickAndCloseMessage(form, "btnEvaluateConnectivity")
					Dim log As String = Find(Of TextBox)(form, "tbResults").Text
					' Failure is expected even though every web service validates. The only NOT
					' AVAILABLE line among the expected results is for 203.0.113.115.
					Assert.Equal("Connectivity test failed", message)
					Assert.Contains("Successfully validated all web services", log)
					Assert.Contains("Data services available for 203.0.113.100 through port 443 and 28903. Analytic services available through port 28906.", log)
					Assert.Contains("Data services available for 203.0.113.107 through port 443 only. Analytic services not available.", log)
					Assert.Contains("Data services available for 203.0.113.114 through extended port 28903 only.", log)
					Assert.Contains("Data services NOT AVAILABLE for 203.0.113.115 through port 443 or 28903.", log)
					Assert.Contains("Data services available for 203.0.113.116 through port 443 and 28903.", log)
					Assert.Equal({"Validating Address - 203.0.113.100", "Validating Address - 203.0.113.107", "Validating Address - 203.0.113.114", "Validating Address - 203.0.113.115", "Validating Address - 203.0.113.116", "Network Connectivity Assessor"}, titles)
					Assert.Equal(Drawing.Color.Red, Find(Of TextBox)(form, "tbResults").ForeColor)
				End Using
			End Sub)
	End Sub

	' Job 6
	<Fact>
	Public Sub CopyPutsTheWholeLogOnTheClipboard()
		Using form As Form = OpenForm()
			' Run only to fill the log with several lines; its message is not checked.
			CheckHost(form, "Other Services", "no-such-host.invalid", "443")
			Dim message As String = ClickAndCloseMessage(form, "btnCopyToClipboard")
			Assert.Equal("Results copied to your clipboard", message)
			Assert.Equal(Find(Of TextBox)(form, "tbResults").Text, Clipboard.GetText())
		End Using
	End Sub

End Class
