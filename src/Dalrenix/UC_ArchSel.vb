''' <summary>
''' A text box and a "..." button that picks the backup file.
''' </summary>
Public Class UC_ArchSel
	Inherits UserControl

	Private WithEvents txtArch As New TextBox
	Private WithEvents cmdArch As New Button

	Public Event TxtChg(sender As Object, e As EventArgs)

	Public Sub New()
		txtArch.SetBounds(0, 0, Width - 32, 20) : txtArch.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
		cmdArch.SetBounds(Width - 27, 0, 27, 21) : cmdArch.Anchor = AnchorStyles.Right Or AnchorStyles.Top
		cmdArch.Text = "..."
		Controls.AddRange({txtArch, cmdArch})
	End Sub

	Public Property SelArch As String
		Get
			Return txtArch.Text
		End Get
		Set(value As String)
			txtArch.Text = value
		End Set
	End Property

	Private Sub CmdArch_Click(sender As Object, e As EventArgs) Handles cmdArch.Click
		Using Dlg As New SaveFileDialog With {.Filter = "Respaldo (*.bak)|*.bak|Todos (*.*)|*.*", .OverwritePrompt = False, .FileName = SelArch}
			If Dlg.ShowDialog(Me) = DialogResult.OK Then SelArch = Dlg.FileName
		End Using
	End Sub

	Private Sub TxtArch_TextChanged(sender As Object, e As EventArgs) Handles txtArch.TextChanged
		RaiseEvent TxtChg(Me, e)
	End Sub

	Private Sub TxtArch_LostFocus(sender As Object, e As EventArgs) Handles txtArch.LostFocus
		OnLostFocus(e)
	End Sub
End Class
