Namespace My

	Partial Friend Class MyApplication

		Protected Overrides Sub OnCreateMainForm()
			Me.MainForm = Global.Dalrenix.SQLBakLite
		End Sub

	End Class

End Namespace
