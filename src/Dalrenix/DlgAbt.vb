''' <summary>
''' The About dialog.
''' </summary>
Public Class DlgAbt
	Inherits Form

	Public Sub New()
		Dim CmdOK As New Button With {.Text = "Aceptar", .DialogResult = DialogResult.OK, .Location = New Drawing.Point(197, 70)}

		Controls.Add(New Label With {.Text = $"{My.Application.Info.Title}{vbNewLine}Versión {My.Application.Info.Version}{vbNewLine}{My.Application.Info.Copyright}",
		                             .Location = New Drawing.Point(12, 12), .Size = New Drawing.Size(260, 50)})
		Controls.Add(CmdOK)

		Text = $"Acerca de {My.Application.Info.Title}"
		ClientSize = New Drawing.Size(284, 105)
		FormBorderStyle = FormBorderStyle.FixedDialog : MaximizeBox = False : MinimizeBox = False
		StartPosition = FormStartPosition.CenterParent
		AcceptButton = CmdOK : CancelButton = CmdOK
	End Sub
End Class
