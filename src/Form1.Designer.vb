<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class Form1
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents label1_label As System.Windows.Forms.Label
	Public WithEvents Button2 As System.Windows.Forms.Button
	Public WithEvents Button1 As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.label1_label = New System.Windows.Forms.Label
		Me.Button2 = New System.Windows.Forms.Button
		Me.Button1 = New System.Windows.Forms.Button
		Me.SuspendLayout()
		Me.ToolTip1.Active = True
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(519, 337)
		Me.Location = New System.Drawing.Point(4, 23)
		Me.Icon = CType(resources.GetObject("Form1.Icon"), System.Drawing.Icon)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowInTaskbar = True
		Me.HelpButton = False
		Me.WindowState = System.Windows.Forms.FormWindowState.Normal
		Me.Enabled = True
		Me.KeyPreview = False
		Me.MaximizeBox = True
		Me.MinimizeBox = True
		Me.Text = "Suppression des drivers"
		Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
		Me.ControlBox = True
		Me.StartPosition = System.Windows.Forms.FormStartPosition.WindowsDefaultLocation
		Me.Name = "Form1"
		label1_label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		label1_label.BackColor = System.Drawing.SystemColors.Control
		label1_label.ForeColor = System.Drawing.Color.White
		label1_label.Size = New System.Drawing.Size(500, 250)
		label1_label.Location = New System.Drawing.Point(9, 10)
		label1_label.Image = CType(resources.GetObject("label1_label.Image"), System.Drawing.Image)
		label1_label.ImageAlign = System.Drawing.ContentAlignment.TopRight
		label1_label.Cursor = System.Windows.Forms.Cursors.Default
		label1_label.RightToLeft = System.Windows.Forms.RightToLeft.No
		label1_label.UseMnemonic = True
		label1_label.Visible = True
		label1_label.AutoSize = False
		label1_label.BorderStyle = System.Windows.Forms.BorderStyle.None
		label1_label.Enabled = True
		label1_label.Font = New System.Drawing.Font("Arial", 10!, System.Drawing.FontStyle.Regular Or System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		label1_label.Name = "label1_label"
		Button2.Size = New System.Drawing.Size(99, 49)
		Button2.Location = New System.Drawing.Point(272, 271)
		Button2.TabIndex = 1
		Button2.BackColor = System.Drawing.SystemColors.Control
		Button2.ForeColor = System.Drawing.SystemColors.ControlText
		Button2.Cursor = System.Windows.Forms.Cursors.Default
		Button2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Button2.Text = "Non"
		Button2.Visible = True
		Button2.AutoSize = False
		Button2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Tile
		Button2.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
		Button2.FlatStyle = System.Windows.Forms.FlatStyle.Standard
		Button2.Name = "Button2"
		Button1.Size = New System.Drawing.Size(99, 49)
		Button1.Location = New System.Drawing.Point(127, 271)
		Button1.TabIndex = 0
		Button1.BackColor = System.Drawing.SystemColors.Control
		Button1.ForeColor = System.Drawing.SystemColors.ControlText
		Button1.Cursor = System.Windows.Forms.Cursors.Default
		Button1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Button1.Text = "Oui"
		Button1.Visible = True
		Button1.AutoSize = False
		Button1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Tile
		Button1.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter
		Button1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
		Button1.Name = "Button1"
		Me.Controls.Add(label1_label)
		Me.Controls.Add(Button2)
		Me.Controls.Add(Button1)
		Me.ResumeLayout(False)
	End Sub
#End Region 
End Class
