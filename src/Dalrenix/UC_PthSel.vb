''' <summary>
''' A text box and a "..." button that picks a folder.
''' </summary>
Public Class UC_PthSel
	Inherits UserControl

	Private WithEvents txtPth As New TextBox
	Private WithEvents cmdPth As New Button

	Public Event FldrChg()

	Public Sub New()
		txtPth.SetBounds(0, 0, Width - 32, 20) : txtPth.Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
		cmdPth.SetBounds(Width - 27, 0, 27, 21) : cmdPth.Anchor = AnchorStyles.Right Or AnchorStyles.Top
		cmdPth.Text = "..."
		Controls.AddRange({txtPth, cmdPth})
	End Sub

	Public Property SelPth As String
		Get
			Return txtPth.Text
		End Get
		Set(value As String)
			txtPth.Text = value
		End Set
	End Property

	Private Sub CmdPth_Click(sender As Object, e As EventArgs) Handles cmdPth.Click
		Using Dlg As New FolderBrowserDialog With {.SelectedPath = SelPth}
			If Dlg.ShowDialog(Me) = DialogResult.OK Then SelPth = Dlg.SelectedPath
		End Using
	End Sub

	Private Sub TxtPth_TextChanged(sender As Object, e As EventArgs) Handles txtPth.TextChanged
		RaiseEvent FldrChg()
	End Sub
End Class
