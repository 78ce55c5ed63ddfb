' Stand-in for the Windows Media Player control (WMPLib), which is not to be had off Windows.
' There is no sound device here: the player only keeps what it is told, the file, the settings
' and whether it plays, pauses or stops.
Namespace WMPLib

	Public Class WindowsMediaPlayer
		Public Property URL As String = String.Empty
		Public ReadOnly Property settings As New Settings
		Public ReadOnly Property controls As New Controls
	End Class

	Public Class Settings
		Public Property autoStart As Boolean = True
		Public Property volume As Integer = 100
		Public ReadOnly Property Modes As New Dictionary(Of String, Boolean)

		Public Sub setMode(bstrMode As String, varfMode As Boolean)
			Modes(bstrMode) = varfMode
		End Sub
	End Class

	Public Class Controls
		''' <summary>"playing", "paused" or "stopped".</summary>
		Public Property State As String = "stopped"

		Public Sub play()
			State = "playing"
		End Sub

		Public Sub pause()
			State = "paused"
		End Sub

		Public Sub [stop]()
			State = "stopped"
		End Sub
	End Class

End Namespace
