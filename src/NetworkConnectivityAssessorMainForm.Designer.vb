Partial Public Class NetworkConnectivityAssessorMainForm
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents lblResults As System.Windows.Forms.Label
	Friend WithEvents lblInternetAddress As System.Windows.Forms.Label
	Friend WithEvents btnEvaluateConnectivity As System.Windows.Forms.Button
	Friend WithEvents lblServices As System.Windows.Forms.Label
	Friend WithEvents tbInternetAddress As System.Windows.Forms.TextBox
	Friend WithEvents tbPortNumber As System.Windows.Forms.TextBox
	Friend WithEvents lblPortNumber As System.Windows.Forms.Label
	Friend WithEvents cmbServices As System.Windows.Forms.ComboBox
	Friend WithEvents tbResults As System.Windows.Forms.TextBox
	Friend WithEvents chkAllDomains As System.Windows.Forms.CheckBox
	Friend WithEvents btnCopyToClipboard As System.Windows.Forms.Button

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NetworkConnectivityAssessorMainForm))
		Me.btnEvaluateConnectivity = New System.Windows.Forms.Button()
		Me.tbInternetAddress = New System.Windows.Forms.TextBox()
		Me.tbPortNumber = New System.Windows.Forms.TextBox()
		Me.cmbServices = New System.Windows.Forms.ComboBox()
		Me.lblInternetAddress = New System.Windows.Forms.Label()
		Me.lblServices = New System.Windows.Forms.Label()
		Me.lblPortNumber = New System.Windows.Forms.Label()
		Me.tbResults = New System.Windows.Forms.TextBox()
		Me.lblResults = New System.Windows.Forms.Label()
		Me.btnCopyToClipboard = New System.Windows.Forms.Button()
		Me.chkAllDomains = New System.Windows.Forms.CheckBox()
		Me.SuspendLayout()
		'
		'btnEvaluateConnectivity
		'
		Me.btnEvaluateConnectivity.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.btnEvaluateConnectivity.Location = New System.Drawing.Point(16, 471)
		Me.btnEvaluateConnectivity.Name = "btnEvaluateConnectivity"
		Me.btnEvaluateConnectivity.Size = New System.Drawing.Size(160, 23)
		Me.btnEvaluateConnectivity.TabIndex = 3
		Me.btnEvaluateConnectivity.Text = "Evaluate Connectivity"
		'
		'tbInternetAddress
		'
		Me.tbInternetAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tbInternetAddress.Location = New System.Drawing.Point(16, 40)
		Me.tbInternetAddress.Name = "tbInternetAddress"
		Me.tbInternetAddress.Size = New System.Drawing.Size(426, 20)
		Me.tbInternetAddress.TabIndex = 0
		'
		'tbPortNumber
		'
		Me.tbPortNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tbPortNumber.Enabled = False
		Me.tbPortNumber.Location = New System.Drawing.Point(16, 136)
		Me.tbPortNumber.Name = "tbPortNumber"
		Me.tbPortNumber.ReadOnly = True
		Me.tbPortNumber.Size = New System.Drawing.Size(426, 20)
		Me.tbPortNumber.TabIndex = 2
		'
		'cmbServices
		'
		Me.cmbServices.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmbServices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbServices.DropDownWidth = 300
		Me.cmbServices.Items.AddRange(New Object() {optService_HTTP, optService_HTTPS, optService_FTP, optService_SMTP, optService_RDP, optService_28903_443_80, optService_OTHER})
		Me.cmbServices.Location = New System.Drawing.Point(16, 88)
		Me.cmbServices.Name = "cmbServices"
		Me.cmbServices.Size = New System.Drawing.Size(426, 21)
		Me.cmbServices.TabIndex = 1
		'
		'lblInternetAddress
		'
		Me.lblInternetAddress.Location = New System.Drawing.Point(16, 24)
		Me.lblInternetAddress.Name = "lblInternetAddress"
		Me.lblInternetAddress.Size = New System.Drawing.Size(146, 23)
		Me.lblInternetAddress.TabIndex = 4
		Me.lblInternetAddress.Text = "Domain Name or IP Address"
		'
		'lblServices
		'
		Me.lblServices.Location = New System.Drawing.Point(16, 72)
		Me.lblServices.Name = "lblServices"
		Me.lblServices.Size = New System.Drawing.Size(344, 23)
		Me.lblServices.TabIndex = 5
		Me.lblServices.Text = "Web Service"
		'
		'lblPortNumber
		'
		Me.lblPortNumber.Location = New System.Drawing.Point(16, 120)
		Me.lblPortNumber.Name = "lblPortNumber"
		Me.lblPortNumber.Size = New System.Drawing.Size(344, 23)
		Me.lblPortNumber.TabIndex = 6
		Me.lblPortNumber.Text = "Port Number"
		'
		'tbResults
		'
		Me.tbResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tbResults.BackColor = System.Drawing.SystemColors.Info
		Me.tbResults.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.tbResults.ForeColor = System.Drawing.Color.Blue
		Me.tbResults.Location = New System.Drawing.Point(16, 183)
		Me.tbResults.Multiline = True
		Me.tbResults.Name = "tbResults"
		Me.tbResults.ReadOnly = True
		Me.tbResults.ScrollBars = System.Windows.Forms.ScrollBars.Both
		Me.tbResults.Size = New System.Drawing.Size(426, 272)
		Me.tbResults.TabIndex = 5
		'
		'lblResults
		'
		Me.lblResults.Location = New System.Drawing.Point(16, 168)
		Me.lblResults.Name = "lblResults"
		Me.lblResults.Size = New System.Drawing.Size(344, 23)
		Me.lblResults.TabIndex = 8
		Me.lblResults.Text = "Results"
		'
		'btnCopyToClipboard
		'
		Me.btnCopyToClipboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnCopyToClipboard.Location = New System.Drawing.Point(282, 471)
		Me.btnCopyToClipboard.Name = "btnCopyToClipboard"
		Me.btnCopyToClipboard.Size = New System.Drawing.Size(160, 23)
		Me.btnCopyToClipboard.TabIndex = 4
		Me.btnCopyToClipboard.Text = "Copy results to Clipboard"
		'
		'chkAllDomains
		'
		Me.chkAllDomains.AutoSize = True
		Me.chkAllDomains.Location = New System.Drawing.Point(168, 24)
		Me.chkAllDomains.Name = "chkAllDomains"
		Me.chkAllDomains.Size = New System.Drawing.Size(269, 17)
		Me.chkAllDomains.TabIndex = 9
		Me.chkAllDomains.Text = "Check All Primary Domain Names and IP Addresses"
		Me.chkAllDomains.UseVisualStyleBackColor = True
		Me.chkAllDomains.Visible = False
		'
		'NetworkConnectivityAssessorMainForm
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(460, 506)
		Me.Controls.Add(Me.btnCopyToClipboard)
		Me.Controls.Add(Me.tbResults)
		Me.Controls.Add(Me.cmbServices)
		Me.Controls.Add(Me.tbPortNumber)
		Me.Controls.Add(Me.tbInternetAddress)
		Me.Controls.Add(Me.btnEvaluateConnectivity)
		Me.Controls.Add(Me.lblResults)
		Me.Controls.Add(Me.lblPortNumber)
		Me.Controls.Add(Me.lblServices)
		Me.Controls.Add(Me.lblInternetAddress)
		Me.Controls.Add(Me.chkAllDomains)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Name = "NetworkConnectivityAssessorMainForm"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Network Connectivity Assessor"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

End Class
