Namespace My

	Partial Friend Class MyApplication

		Protected Overrides Sub OnCreateMainForm()
			Me.MainForm = Global.Dalrenix.SQLBakLite
		End Sub

		''' <summary>
		''' An error that no handler catches is shown and the window stays, as WinForms' own dialog
		''' does on Windows; Mono would end the process instead.
		''' </summary>
		Private Sub MyApplication_UnhandledException(sender As Object, e As ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
			MsgBox(e.Exception.Message, MsgBoxStyle.Critical)
			e.ExitApplication = False
		End Sub

	End Class

End Namespace
