' Stand-in for the Windows Media Player control (WMPLib), which is not to be had off Windows.
' There is no sound device here: the player only keeps what it is told, the file, the settings
' and whether it plays, pauses or stops, and ends a track that does not loop once it has run its
' length.
Namespace WMPLib

	Public Enum WMPPlayState
		wmppsStopped = 1
		wmppsPaused = 2
		wmppsPlaying = 3
		wmppsTransitioning = 9
	End Enum

	Public Class WindowsMediaPlayer
		Public Property URL As String = String.Empty
		Public ReadOnly Property settings As New Settings
		Public ReadOnly Property controls As New Controls

		Public ReadOnly Property playState As WMPPlayState
			Get
				Dim blnLoop As Boolean = False
				settings.Modes.TryGetValue("loop", blnLoop)
				If controls.State = "playing" AndAlso Not blnLoop AndAlso controls.Played.Elapsed >= TrackLength() Then controls.stop()
				Select Case controls.State
					Case "playing" : Return WMPPlayState.wmppsPlaying
					Case "paused" : Return WMPPlayState.wmppsPaused
					Case Else : Return WMPPlayState.wmppsStopped
				End Select
			End Get
		End Property

		''' <summary>Stops and lets go of the file.</summary>
		Public Sub close()
			controls.stop()
			URL = String.Empty
		End Sub

		''' <summary>
		''' The length of a constant-bitrate MP3 file: its size over the bitrate in the frame header
		''' at its start (MPEG-1 or MPEG-2 layer III).
		''' </summary>
		Private Function TrackLength() As TimeSpan
			Dim header(2) As Byte
			Using file As IO.FileStream = IO.File.OpenRead(URL)
				file.Read(header, 0, header.Length)
				Dim kbps As Integer() = If((header(1) And &H8) <> 0,
					{0, 32, 40, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320},
					{0, 8, 16, 24, 32, 40, 48, 56, 64, 80, 96, 112, 128, 144, 160})
				Return TimeSpan.FromSeconds(file.Length * 8 / (kbps(header(2) >> 4) * 1000))
			End Using
		End Function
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
		''' <summary>How long the track has played, pauses left out.</summary>
		Friend ReadOnly Property Played As New Stopwatch

		Public Sub play()
			State = "playing"
			Played.Start()
		End Sub

		Public Sub pause()
			State = "paused"
			Played.Stop()
		End Sub

		Public Sub [stop]()
			State = "stopped"
			Played.Reset()
		End Sub
	End Class

End Namespace
