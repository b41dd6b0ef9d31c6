''' <summary>
''' WinRAR's path and parameters. The stored values of the settings are shown where they are set,
''' else the defaults that the caller assigned.
''' </summary>
Public Class DlgCfgRAR
	Inherits Form

	Private _Cfg As Cfg
	Private txtRutWinRAR As New TextBox
	Private txtPmtWinRAR As New TextBox

	Public Sub New(Cfg As Cfg)
		_Cfg = Cfg

		Dim CmdOK As New Button With {.Text = "Aceptar", .DialogResult = DialogResult.OK}
		Dim CmdCnl As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}

		Controls.Add(New Label With {.Text = "Ruta de WinRAR:", .Location = New Drawing.Point(12, 15), .AutoSize = True})
		txtRutWinRAR.SetBounds(120, 12, 300, 20)
		Controls.Add(New Label With {.Text = "Parámetros:", .Location = New Drawing.Point(12, 41), .AutoSize = True})
		txtPmtWinRAR.SetBounds(120, 38, 300, 20)
		CmdOK.Location = New Drawing.Point(264, 70) : CmdCnl.Location = New Drawing.Point(345, 70)
		Controls.AddRange({txtRutWinRAR, txtPmtWinRAR, CmdOK, CmdCnl})

		Text = "Configuración de WinRAR"
		ClientSize = New Drawing.Size(432, 105)
		FormBorderStyle = FormBorderStyle.FixedDialog : MaximizeBox = False : MinimizeBox = False
		StartPosition = FormStartPosition.CenterParent
		AcceptButton = CmdOK : CancelButton = CmdCnl
	End Sub

	Public Property RutWinRAR As String
		Get
			Return txtRutWinRAR.Text
		End Get
		Set(value As String)
			txtRutWinRAR.Text = value
		End Set
	End Property

	Public Property PmtWinRAR As String
		Get
			Return txtPmtWinRAR.Text
		End Get
		Set(value As String)
			txtPmtWinRAR.Text = value
		End Set
	End Property

	Private Sub DlgCfgRAR_Load(sender As Object, e As EventArgs) Handles Me.Load
		If Not String.IsNullOrEmpty(_Cfg.RutWinRAR) Then RutWinRAR = _Cfg.RutWinRAR
		If Not String.IsNullOrEmpty(_Cfg.PmtWinRAR) Then PmtWinRAR = _Cfg.PmtWinRAR
	End Sub
End Class
