''' <summary>
''' Adds this program, run with "-B", to the scheduled tasks as a daily task.
''' </summary>
Public Class DlgTskAgr
	Inherits Form

	Friend txtNomTsk As New TextBox
	Friend txtDscTsk As New TextBox
	Friend txtUsr As New TextBox
	Friend txtPsw As New TextBox With {.UseSystemPasswordChar = True}
	Friend dtpIni As New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "dd/MM/yyyy HH:mm"}
	Friend WithEvents cmdOK As New Button With {.Text = "Aceptar"}

	Public Sub New()
		Dim CmdCnl As New Button With {.Text = "Cancelar", .DialogResult = DialogResult.Cancel}
		Dim Y As Integer = 12

		For Each Cmp As KeyValuePair(Of String, Control) In New Dictionary(Of String, Control) From {
			{"Nombre:", txtNomTsk}, {"Descripción:", txtDscTsk}, {"Usuario:", txtUsr}, {"Contraseña:", txtPsw}, {"Inicio:", dtpIni}}
			Controls.Add(New Label With {.Text = Cmp.Key, .Location = New Drawing.Point(12, Y + 3), .AutoSize = True})
			Cmp.Value.SetBounds(100, Y, 260, 20)
			Controls.Add(Cmp.Value)
			Y += 26
		Next

		cmdOK.Location = New Drawing.Point(204, Y + 8) : CmdCnl.Location = New Drawing.Point(285, Y + 8)
		Controls.AddRange({cmdOK, CmdCnl})

		Text = "Agregar a Tareas programadas"
		ClientSize = New Drawing.Size(372, Y + 43)
		FormBorderStyle = FormBorderStyle.FixedDialog : MaximizeBox = False : MinimizeBox = False
		StartPosition = FormStartPosition.CenterParent
		AcceptButton = cmdOK : CancelButton = CmdCnl
	End Sub

	Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
		ScheduledTsk.AgrPrg(txtNomTsk.Text, txtDscTsk.Text, txtUsr.Text, txtPsw.Text, dtpIni.Value, "", "",
		                    Reflection.Assembly.GetExecutingAssembly.Location, "-B")
		DialogResult = DialogResult.OK
	End Sub
End Class
