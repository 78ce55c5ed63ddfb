Imports MissionAttacker.MissionAttacker.modCommon

''' <summary>
''' Covers the title, options and how-to screens, the sound files, the music player, error logging
''' and the help icon.
''' </summary>
Public Class StartTests

	<Fact>
	Public Sub StartedFormShowsTitleAndWaitsForStart()
		Using g As New Game
			' Game's constructor has already waited for this screen.
			Assert.Equal(ProgressStatValues.WaitingForStart, ProgressStat)
			Dim bmp As Drawing.Bitmap = CType(g.Form.picMain.Image, Drawing.Bitmap)
			' The title is drawn on the opening picture at (80, 100), the guide at (140, 240).
			Assert.Equal(GetResBitmap("title").GetPixel(0, 0), bmp.GetPixel(100, 120))
			Assert.Equal(GetResBitmap("guide").GetPixel(0, 0), bmp.GetPixel(150, 250))
			Assert.Equal(GetResBitmap("opening").GetPixel(0, 0), bmp.GetPixel(10, 10))
			' The private font collection holds exactly one family.
			Assert.Single(CType(g.Field("pfcReigaso"), Drawing.Text.PrivateFontCollection).Families)
			Assert.True(g.Player("mscOpening").settings.Modes("loop"))
		End Using
	End Sub

	<Fact>
	Public Sub KeyShowsOptionsWithDefaults()
		Using g As New Game
			' Any key, here "a", leaves the title for the options.
			g.Key("a")
			Game.WaitFor(Function() g.Form.pnlOption.Visible, 5000)
			Assert.Equal(ProgressStatValues.OptionSelecting, ProgressStat)
			Assert.Equal(5, g.Form.cboMission.SelectedValue)
			Assert.Equal("gameBGM1", g.Form.cboBGM.SelectedValue)
			Assert.True(g.Form.chkSE.Checked)
		End Using
	End Sub

	<Fact>
	Public Sub NextStoresOptionsAndShowsHowTo()
		Using g As New Game
			g.Click(g.Form.picMain)
			Game.WaitFor(Function() g.Form.pnlOption.Visible, 5000)
			' The third mission entry stores StageCount 10 and the first BGM entry stores an empty
			' BGM; the values reach SelectedOption only when Next is clicked.
			g.Form.cboMission.SelectedIndex = 2
			g.Form.cboBGM.SelectedIndex = 0
			g.Form.chkSE.Checked = False
			g.Click(g.Form.btnNext)
			Game.WaitFor(Function() g.Form.pnlHowto.Visible, 5000)
			Assert.False(g.Form.pnlOption.Visible)
			Assert.Equal(ProgressStatValues.ShowingHowTo, ProgressStat)
			Assert.Equal(10, SelectedOption.StageCount)
			Assert.Equal(String.Empty, SelectedOption.BGM)
			Assert.False(SelectedOption.SE)
		End Using
	End Sub

	<Fact>
	Public Sub ClosingRemovesTheTemporarySoundFiles()
		' The sound resources are written out as temp files whose names start with MsAt@, and the
		' list taken before leaves out files from other runs.
		Dim Sounds = Function() IO.Directory.GetFiles(IO.Path.GetTempPath, "MsAt@*")
		Dim before As String() = Sounds()
		Using g As New Game
			Dim made As String() = Sounds().Except(before).ToArray
			Assert.NotEmpty(made)
			g.Form.Close()
			Game.Pump(200)
			' Closing the form deletes every file it made.
			Assert.Empty(Sounds().Intersect(made))
		End Using
		' Closed on the orders screen, the mission stops there, with no error and no sound left.
		Using g As New Game
			Dim strCaption As String = Nothing
			' An error dialog captioned エラー would be recorded and closed; strCaption stays Nothing
			' if none appears.
			Game.WhenTrue(Function() Application.OpenForms.Count > 0 AndAlso Application.OpenForms(0).Text = "エラー", Sub()
																									  strCaption = Application.OpenForms(0).Text
																									  Application.OpenForms(0).Close()
																								  End Sub)
			' The form is closed on the orders screen, before the mission flies.
			Game.WhenTrue(Function() ProgressStat = ProgressStatValues.StartingStage, Sub() g.Form.Close())
			g.StartGame(Fly:=False)
			Game.Pump(3000)
			Assert.True(g.Form.IsDisposed)
			Assert.Null(strCaption)
			Assert.False(g.Form.tmrGame.Enabled)
			Assert.Empty(Sounds().Except(before))
		End Using
	End Sub

	<Fact>
	Public Sub MusicPlayerWaitsOutASyncTrackAndLetsGoOfThePreviousOne()
		Using m As New MusicPlayer(GetResFile("jingle_clear"))
			' PlaySync returns only after the track has finished, so the player reads as stopped
			' at once.
			m.PlaySync()
			Assert.Equal(WMPLib.WMPPlayState.wmppsStopped, Game.PlayerOf(m).playState)
			Dim first As WMPLib.WindowsMediaPlayer = Game.PlayerOf(m)
			Dim strFirst As String = first.URL
			' PlayLoop moves to a new player; the first one is closed, so its URL is emptied and
			' its temp file is deleted.
			m.PlayLoop()
			Assert.Equal(String.Empty, first.URL)
			Assert.False(IO.File.Exists(strFirst))
		End Using
	End Sub

	<Fact>
	Public Sub FailingStepIsLoggedAndEndsTheGame()
		Using g As New Game
			Dim strLog As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(frmMain).Assembly.Location), "MissionAttacker.log")
			' The log is deleted first, so the check sees only this run's line.
			IO.File.Delete(strLog)
			Dim strCaption As String = Nothing
			Game.WhenTrue(Function() Application.OpenForms.Count > 1, Sub()
																		  strCaption = Application.OpenForms(1).Text
																		  Application.OpenForms(1).Close()
																	  End Sub)
			' No scenario has been drawn yet, so mission 1 has none to read.
			g.Invoke("StartMission")
			Assert.Equal("エラー", strCaption)
			' The tab-separated line from WriteLog carries Kind "E" and Where "StartMission(#1)"
			' for the failing step.
			Assert.Contains(vbTab & "E" & vbTab & "StartMission(#1)" & vbTab, IO.File.ReadAllText(strLog))
			Assert.True(g.Form.IsDisposed)
		End Using
	End Sub

	<Fact>
	Public Sub HelpIconOpensTheHelpFileInTheViewer()
		Dim strDir As String = AppDomain.CurrentDomain.BaseDirectory
		Dim psi As New ProcessStartInfo("mono", "MissionAttacker.exe") With {.UseShellExecute = False, .WorkingDirectory = strDir}
		' MONO_HELP_VIEWER names the viewer the game is to launch, found five levels up from the
		' test output folder.
		psi.EnvironmentVariables("MONO_HELP_VIEWER") = IO.Path.GetFullPath(IO.Path.Combine(strDir, "../../../../../stubs/help-viewer"))
		Using p As Process = Process.Start(psi)
			Try
				' The help icon, beside the version link, once the opening has faded in.
				Game.XDoTool("search --sync --name ver1 sleep 4 mousemove --window %1 123 12 sleep 0.6 click 1")
				Dim strArgs As String = String.Empty
				Game.WaitFor(Function()
								 ' pgrep lists the running xchm with its arguments, which then
								 ' show the help file it was given.
								 Using pg As Process = Process.Start(New ProcessStartInfo("pgrep", "-a xchm") With {.UseShellExecute = False, .RedirectStandardOutput = True})
									 strArgs = pg.StandardOutput.ReadToEnd
								 End Using
								 Return strArgs <> String.Empty
							 End Function, 10000)
				Assert.Contains("xchm " & IO.Path.Combine(strDir, "MissionAttacker.chm"), strArgs)
				Assert.True(IO.File.Exists(IO.Path.Combine(strDir, "MissionAttacker.chm")))
			Finally
				' The viewer and the game are killed even when an assert fails, so nothing is left
				' running on the display.
				Process.Start("pkill", "xchm").WaitForExit()
				p.Kill()
			End Try
		End Using
	End Sub

End Class
