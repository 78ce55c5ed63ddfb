Imports MissionAttacker.MissionAttacker.modCommon

''' <summary>
''' Each test drives one frmMain through Game; Fly and ToEnding below set up or play out a mission
''' so that a single outcome can be checked.
''' </summary>
Public Class MissionTests

	<Fact>
	Public Sub StartDrawsScenariosAndStartsMissionOne()
		Using g As New Game
			Dim opening As WMPLib.WindowsMediaPlayer = g.Player("mscOpening")
			g.StartGame(5)
			' The opening music fades out to silence, and its player lets go of the file.
			Assert.Equal(0, opening.settings.volume)
			Assert.Equal(String.Empty, opening.URL)
			Assert.Equal(1, g.Stats.CurrStage)
			' With 5 chosen, five scenarios are drawn and every mission's result starts as None.
			Assert.Equal(5, g.Scenarios.Length)
			Assert.Equal({Result.None, Result.None, Result.None, Result.None, Result.None}, g.Stats.MissionClear)
			Assert.True(g.Form.tmrGame.Enabled)
			Assert.Equal(MusicPlayer.StatusValue.NotReady, CType(g.Field("mscOpening"), MusicPlayer).Status)
			Assert.Equal(30, g.Player("mscBGM").settings.volume)
			Assert.True(g.Player("mscBGM").settings.Modes("loop"))
			Assert.NotNull(g.Field("clsObjDt"))
		End Using
	End Sub

	<Fact>
	Public Sub ScenarioPairsEachTypeWithItsTargetAndArm()
		Using g As New Game
			' Two thousand draws make it all but certain that every type and both ends of the
			' distance range turn up, so the Distinct, Min and Max checks do not fail by chance.
			SelectedOption.StageCount = 2000
			g.Invoke("GenerateScenario")
			Dim expected As New Dictionary(Of Integer, Tuple(Of Targets, Arms)) From {
				{1, Tuple.Create(Targets.BattleShip, Arms.Torpedo)},
				{2, Tuple.Create(Targets.BattleShip, Arms.Bomb)},
				{3, Tuple.Create(Targets.Base, Arms.Bomb)}}
			For Each s As Scenario In g.Scenarios
				' A Type outside 1 to 3 is not a key of expected, so the lookup throws and the
				' test fails.
				Assert.Equal(expected(s.Type), Tuple.Create(s.Target, s.ArmType))
				Assert.InRange(s.Distance, 90, 150)
			Next
			Assert.Equal(3, g.Scenarios.Select(Function(s) s.Type).Distinct.Count)
			Assert.Equal(90, g.Scenarios.Min(Function(s) s.Distance))
			Assert.Equal(150, g.Scenarios.Max(Function(s) s.Distance))
		End Using
	End Sub

	<Fact>
	Public Sub KeysMoveThePlaneAndSpaceDropsTheWeapon()
		Using g As New Game
			g.StartGame()
			' With no objects appearing by chance, nothing can collide with the plane during the
			' movement checks.
			g.Quiet()
			Dim x0 As Integer = g.Mission.SelfPos.X
			g.Key("Down", "keydown")
			Game.Pump(1000)
			g.Key("Down", "keyup")
			' Holding Down moves the plane in steps of 5 downward and 8 forward per tick, so both
			' coordinates stay multiples of those steps.
			Assert.InRange(g.Mission.SelfPos.Y, 50, 300)
			Assert.Equal(0, g.Mission.SelfPos.Y Mod 5)
			Assert.True(g.Mission.SelfPos.X > x0)
			Assert.Equal(0, g.Mission.SelfPos.X Mod 8)
			' Held for three seconds, q climbs the plane all the way to its top, Y 10, whatever
			' height the dive left it at.
			g.Key("q", "keydown")
			Game.Pump(3000)
			g.Key("q", "keyup")
			Assert.Equal(10, g.Mission.SelfPos.Y)
			g.Key("space", "keydown")
			Game.Pump(300)
			g.Key("space", "keyup")
			' Space drops the weapon: HasArm goes False and exactly one object keyed by the
			' scenario's arm appears.
			Assert.False(g.Mission.HasArm)
			Dim arm As String = If(g.Scenarios(0).ArmType = Arms.Torpedo, "torpedo", "bomb")
			Assert.Single(g.Mission.Objects, Function(o) o.DataKey = arm)
		End Using
	End Sub

	<Fact>
	Public Sub ObjectsAppearByStageMultipliableAndStackableRules()
		Using g As New Game
			g.StartGame()
			' With the timer off, the test calls ExecMission itself, one tick per call, so nothing
			' moves objects between checks.
			g.Form.tmrGame.Enabled = False
			For Each r As DataRow In g.Data.Rows
				' Frequency 1000 brings every non-boss object at once and Hittable 0 keeps
				' collisions from ending the mission, so ExecMission keeps returning True for all
				' 60 ticks.
				r("Frequency") = If(r("Boss").Equals(0), 1000, 0)
				r("Hittable") = 0
			Next
			Dim sc As Scenario() = g.Scenarios
			' Scenarios returns the form's own array, so writing sc(0) changes the running mission
			' in place.
			sc(0).Distance = 150
			sc(0).Target = Targets.BattleShip
			For iTick As Integer = 1 To 60
				Assert.True(CBool(g.Invoke("ExecMission")))
				Dim ms As MissionStatistics = g.Mission
				Dim active As List(Of ObjectStatistics) = ms.Objects.Where(Function(o) o.IsActive).ToList
				' The rules under test: at most one friend plane active, at most one enemy plane
				' more than 580 ahead of the plane, and every enemy plane between Y 20 and 200.
				Assert.True(active.Where(Function(o) o.DataKey = "friend_plane").Count <= 1)
				Assert.True(active.Where(Function(o) o.DataKey = "enemy_plane" AndAlso o.AbsPos.X - ms.SelfPos.X > 580).Count <= 1)
				Assert.All(active.Where(Function(o) o.DataKey = "enemy_plane"), Sub(o) Assert.InRange(o.AbsPos.Y, 20, 200))
			Next
			Dim keys As List(Of String) = g.Mission.Objects.Select(Function(o) o.DataKey).ToList
			' On a BattleShip target no balloon comes, while enemy planes stack beyond one and
			' bullets and a friend plane do appear.
			Assert.DoesNotContain("balloon", keys)
			Assert.True(keys.Where(Function(k) k = "enemy_plane").Count > 1)
			Assert.Contains("bullet", keys)
			Assert.Contains("friend_plane", keys)
			' On a base, the ocean-only friend does not come, and the fixed balloon stays where it rose.
			sc(0).Target = Targets.Base
			' Mission returns a copy, but its Objects list is the form's own, so this empties the
			' live list.
			g.Mission.Objects.Clear()
			For iTick As Integer = 1 To 10
				g.Invoke("ExecMission")
			Next
			Dim balloons As List(Of ObjectStatistics) = g.Mission.Objects.Where(Function(o) o.DataKey = "balloon").ToList
			Assert.NotEmpty(balloons)
			Assert.All(balloons, Sub(o) Assert.Equal(o.InitPos, o.AbsPos))
			Assert.All(balloons, Sub(o) Assert.Equal(120, o.AbsPos.Y))
			Assert.DoesNotContain(g.Mission.Objects, Function(o) o.DataKey = "friend_plane")
		End Using
	End Sub

	''' <summary>Flies mission 1 from the given point, tick by tick, to its end.</summary>
	Private Function Fly(g As Game, Type As Integer, SelfX As Integer, SelfY As Integer, Drop As Boolean, Optional Obstacle As String = Nothing) As Result
		Dim sc As Scenario() = g.Scenarios
		' Type sets Target and ArmType in the same pairing the scenario draw uses, and Distance
		' 150 fixes where the target stands.
		sc(0) = New Scenario With {.Type = Type, .Target = If(Type = 3, Targets.Base, Targets.BattleShip), .ArmType = If(Type = 1, Arms.Torpedo, Arms.Bomb), .Distance = 150}
		' A fresh MissionStatistics replaces the form's, so earlier flights leave no objects
		' behind, and HasArm True lets the weapon be dropped.
		Dim ms As New MissionStatistics With {.HasArm = True, .SelfPos = New Drawing.Point(SelfX, SelfY), .Objects = New List(Of ObjectStatistics)}
		If Obstacle IsNot Nothing Then
			' The obstacle sits 30 ahead and 10 below the plane, so it overlaps at once; from
			' (1000, 100) it lands at (1030, 110).
			Dim pnt As New Drawing.Point(SelfX + 30, SelfY + 10)
			ms.Objects.Add(New ObjectStatistics With {.DataKey = Obstacle, .AbsPos = pnt, .InitPos = pnt, .IsActive = True})
		End If
		g.SetField("MissionStat", ms)
		' MissionClear is the form's own array, so clearing it here makes each flight read only
		' its own outcome.
		g.Stats.MissionClear(0) = Result.None
		' Space is held only across the first tick, so the weapon leaves at the starting point.
		If Drop Then g.Key("space", "keydown")
		Dim blnGoing As Boolean = CBool(g.Invoke("ExecMission"))
		If Drop Then g.Key("space", "keyup")
		Dim iTicks As Integer = 1
		' The cap of 400 ticks ends the loop even if the mission never does; the result then reads
		' None and the caller's assert fails.
		Do While blnGoing AndAlso iTicks < 400
			blnGoing = CBool(g.Invoke("ExecMission"))
			iTicks += 1
		Loop
		Return g.Stats.MissionClear(0)
	End Function

	<Fact>
	Public Sub MissionEndsClearedDestroyedOrFailed()
		Using g As New Game
			g.StartGame()
			g.Form.tmrGame.Enabled = False
			g.Quiet()
			' The ship's left edge is at world X 23760 when the distance is 150.
			Assert.Equal(Result.Cleared, Fly(g, 1, 23192, 300, True))
			' The torpedo dropped 568 short of the ship (23760 - 23192) clears from Y 300 but
			' fails from Y 45.
			Assert.Equal(Result.Failed, Fly(g, 1, 23192, 45, True))
			' Bombs dropped 116 short of the target clear both base and ship, from far away they
			' fail, and never dropping fails too.
			Assert.Equal(Result.Cleared, Fly(g, 3, 23644, 45, True))
			Assert.Equal(Result.Cleared, Fly(g, 2, 23644, 45, True))
			Assert.Equal(Result.Failed, Fly(g, 2, 1000, 45, True))
			Assert.Equal(Result.Failed, Fly(g, 3, 24000, 45, False))
			' The enemy plane placed over the plane destroys it.
			Assert.Equal(Result.Destroyed, Fly(g, 3, 1000, 100, False, "enemy_plane"))
		End Using
	End Sub

	<Fact>
	Public Sub HitTestNeedsOpaquePixelsOfBothToOverlap()
		Using g As New Game
			Dim self As Drawing.Bitmap = GetResBitmap("self_level")
			Dim arm As Drawing.Bitmap = GetResBitmap("torpedo_level")
			Dim enemy As Drawing.Bitmap = GetResBitmap("enemy_plane")
			' Hit puts a at (100, 100) and b at the offset (x, y) from it.
			Dim Hit = Function(a As Drawing.Bitmap, b As Drawing.Bitmap, x As Integer, y As Integer) CBool(g.Invoke("HitTest", a, b, New Drawing.Point(100, 100), New Drawing.Point(100 + x, 100 + y)))
			' Offsets close to the pictures' edges pin down where their opaque pixels meet, while
			' 300 to the right is clear of any overlap.
			Assert.True(Hit(self, enemy, 63, 49))
			Assert.True(Hit(self, enemy, -59, -29))
			Assert.False(Hit(self, enemy, 64, 0))
			Assert.False(Hit(self, enemy, 0, -30))
			Assert.False(Hit(self, enemy, 300, 0))
			' The weapon's picture is clear above its bar at Y 40.
			Assert.False(Hit(arm, enemy, 0, 5))
			Assert.True(Hit(arm, enemy, 0, 15))
		End Using
	End Sub

	<Fact>
	Public Sub ResultShowsPictureThenNextStartsTheNextMission()
		Using g As New Game
			g.StartGame(5)
			' A distance of 1 ends mission 1 quickly as Failed, as the assert after the wait
			' confirms.
			g.Scenarios(0).Distance = 1
			Game.WaitFor(Function() g.Form.btnNextStage.Visible, 30000)
			Assert.Equal(ProgressStatValues.ShowingResult, ProgressStat)
			Assert.Equal(Result.Failed, g.Stats.MissionClear(0))
			Dim bmp As Drawing.Bitmap = CType(g.Form.picMain.Image, Drawing.Bitmap)
			' The result picture is left at about 0.3 opacity.
			Assert.InRange(bmp.GetPixel(10, 10).A, 70, 80)
			' The fail caption is drawn over the faded picture, so its pixel at (250, 120) matches
			' the first pixel of str_fail exactly.
			Assert.Equal(GetResBitmap("str_fail").GetPixel(0, 0).ToArgb, bmp.GetPixel(250, 120).ToArgb)
			g.Click(g.Form.btnNextStage)
			Game.WaitFor(Function() ProgressStat = ProgressStatValues.PlayingStage, 30000)
			Assert.Equal(2, g.Stats.CurrStage)
		End Using
	End Sub

	''' <summary>A game of one mission, failed at once, brought to its ending.</summary>
	Private Sub ToEnding(g As Game)
		g.StartGame()
		' With only one mission, Next leads to the ending rather than to mission 2.
		g.Scenarios(0).Distance = 1
		Game.WaitFor(Function() g.Form.btnNextStage.Visible, 30000)
		g.Click(g.Form.btnNextStage)
	End Sub

	<Fact>
	Public Sub EndingShowsClassThenRollsTheCredits()
		Using g As New Game
			Dim shot As Drawing.Bitmap = Nothing
			' The snapshot has to be taken while the ending is on screen, because the end roll
			' later replaces the picture.
			Game.WhenTrue(Function() g.Form.btnExit.Visible, Sub() shot = New Drawing.Bitmap(g.Form.picMain.Image))
			ToEnding(g)
			Game.WaitFor(Function() ProgressStat = ProgressStatValues.ShowingEndroll, 60000)
			' A single failed mission rates class D, and the failure picture follows the target
			' type.
			Assert.Equal(GetResBitmap("classD").GetPixel(0, 0), shot.GetPixel(300, 240))
			Assert.Equal(GetResBitmap("stat_fail_" & If(g.Scenarios(0).Target = Targets.Base, "base", "ship")).GetPixel(0, 0), shot.GetPixel(300, 100))
			Game.Pump(500)
			' After half a second the end roll has advanced.
			Assert.True(CInt(g.Field("EndrollCount")) > 0)
			Assert.Equal(GetResBitmap("end_roll").GetPixel(0, 0), CType(g.Form.picMain.Image, Drawing.Bitmap).GetPixel(100, 100))
		End Using
	End Sub

	<Fact>
	Public Sub ExitButtonClosesTheGameDuringTheEnding()
		Using g As New Game
			' Clicked in the ending's wait, while the Next button's click handler still runs it.
			Game.WhenTrue(Function() g.Form.btnExit.Visible, Sub() g.Click(g.Form.btnExit, False))
			ToEnding(g)
			Assert.True(g.Form.IsDisposed)
		End Using
	End Sub

	<Fact>
	Public Sub ClassFollowsTheShareOfClearedMissions()
		Using g As New Game
			' Only Cleared counts: five of five rate A, four B, three C, one D and none E, and
			' Destroyed rates no better than Failed.
			Dim cases As New Dictionary(Of String, Result()) From {
				{"A", {Result.Cleared, Result.Cleared, Result.Cleared, Result.Cleared, Result.Cleared}},
				{"B", {Result.Cleared, Result.Cleared, Result.Cleared, Result.Cleared, Result.Failed}},
				{"C", {Result.Cleared, Result.Cleared, Result.Cleared, Result.Destroyed, Result.Failed}},
				{"D", {Result.Cleared, Result.Destroyed, Result.Failed, Result.Failed, Result.Failed}},
				{"E", {Result.Destroyed, Result.Destroyed, Result.Failed, Result.Failed, Result.Failed}}}
			g.SetField("EndFlag", True)
			SelectedOption.BGM = String.Empty
			For Each c As KeyValuePair(Of String, Result()) In cases
				SelectedOption.StageCount = c.Value.Length
				' ShowEnding is called directly, so GameStat and ScenarioData are set up to match
				' each case's mission count.
				g.SetField("ScenarioData", New Scenario(c.Value.Length - 1) {})
				g.SetField("GameStat", New GameStatistics With {.CurrStage = c.Value.Length, .MissionClear = c.Value})
				g.Invoke("ShowEnding")
				' Stopping the end-roll timer keeps it from replacing the picture before the
				' check.
				g.Form.tmrEndRoll.Enabled = False
				Assert.Equal(GetResBitmap("class" & c.Key).GetPixel(0, 0), CType(g.Form.picMain.Image, Drawing.Bitmap).GetPixel(300, 240))
			Next
			' A single mission rates C when cleared.
			SelectedOption.StageCount = 1
			g.SetField("GameStat", New GameStatistics With {.CurrStage = 1, .MissionClear = {Result.Cleared}})
			g.Invoke("ShowEnding")
			Assert.Equal(GetResBitmap("classC").GetPixel(0, 0), CType(g.Form.picMain.Image, Drawing.Bitmap).GetPixel(300, 240))
		End Using
	End Sub

End Class
