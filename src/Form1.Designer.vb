<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Friend Class Form1
	Inherits System.Windows.Forms.Form

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	Private components As System.ComponentModel.IContainer
	Public WithEvents lblContatore As System.Windows.Forms.Label

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
		Me.Text1 = New System.Windows.Forms.TextBox()
		Me.lblContatore = New System.Windows.Forms.Label()
		Me.SuspendLayout()
		'
		'Timer1
		'
		Me.Timer1.Enabled = False
		AddHandler Me.Timer1.Tick, AddressOf Timer1_Tick
		'
		'Text1
		'
		Me.Text1.Location = New System.Drawing.Point(12, 40)
		Me.Text1.Name = "Text1"
		Me.Text1.Size = New System.Drawing.Size(376, 20)
		Me.Text1.Visible = False
		'
		'lblContatore
		'
		Me.lblContatore.Location = New System.Drawing.Point(12, 12)
		Me.lblContatore.Name = "lblContatore"
		Me.lblContatore.Size = New System.Drawing.Size(376, 20)
		Me.lblContatore.Text = "Elaborazione in corso..."
		'
		'Form1
		'
		Me.ClientSize = New System.Drawing.Size(400, 44)
		Me.Controls.Add(Me.lblContatore)
		Me.Controls.Add(Me.Text1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.Name = "Form1"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Expo"
		AddHandler Me.FormClosed, AddressOf Form1_FormClosed
		Me.ResumeLayout(False)
	End Sub
End Class
