Namespace My

	Partial Friend Class MyApplication

		Protected Overrides Sub OnCreateMainForm()
			Me.MainForm = Global.MissionAttacker.frmMain
			' Mono's Application.DoEvents, which the game's waits run, can swallow the quit message
			' of a closed main form, so the program ends here once that form has closed.
			AddHandler Me.MainForm.FormClosed, Sub() End
		End Sub

	End Class

End Namespace
