Imports System.Reflection
Imports MissionAttacker.MissionAttacker.modCommon

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts frmMain as the program does and plays it through the X display: keys and clicks are
''' sent with xdotool, and the form's own state is read back.
''' </summary>
Friend Class Game
	Implements IDisposable

	Friend ReadOnly Form As New frmMain

	Friend Sub New()
		Form.Show()
		WaitFor(Function() ProgressStat = ProgressStatValues.WaitingForStart, 20000)
	End Sub

	Friend Shared Sub Pump(MSec As Integer)
		Dim iEnd As Integer = Environment.TickCount + MSec
		Do
			Application.DoEvents()
			Threading.Thread.Sleep(5)
		Loop While Environment.TickCount < iEnd
	End Sub

	Friend Shared Sub WaitFor(Cond As Func(Of Boolean), MSec As Integer)
		Dim iEnd As Integer = Environment.TickCount + MSec
		Do Until Cond()
			If Environment.TickCount > iEnd Then Throw New TimeoutException()
			Pump(20)
		Loop
	End Sub

	''' <summary>Runs xdotool; with Wait off, the game's own loop takes the events as they come.</summary>
	Friend Shared Sub XDoTool(Args As String, Optional Wait As Boolean = True)
		Using p As Process = Process.Start(New ProcessStartInfo("xdotool", Args) With {.UseShellExecute = False})
			If Not Wait Then Return
			p.WaitForExit()
		End Using
		Pump(100)
	End Sub

	' Pauses before the click, so that two clicks on one spot are not taken as a double click.
	Friend Sub Click(Target As Control, Optional Wait As Boolean = True)
		Dim pt As Drawing.Point = Target.PointToScreen(New Drawing.Point(Target.Width \ 2, Target.Height \ 2))
		XDoTool("mousemove " & pt.X & " " & pt.Y & " sleep 0.6 click 1", Wait)
	End Sub

	''' <summary>Presses (or with "keydown", holds) keys, with the pointer over the window.</summary>
	Friend Sub Key(Keys As String, Optional Verb As String = "key")
		Dim pt As Drawing.Point = Form.spltMain.PointToScreen(New Drawing.Point(5, 5))
		XDoTool("mousemove " & pt.X & " " & pt.Y & " " & Verb & " " & Keys)
	End Sub

	''' <summary>Title to options to how-to, with the options given, and Start; with Fly on, until
	''' the plane flies.</summary>
	Friend Sub StartGame(Optional Missions As Integer = 1, Optional Fly As Boolean = True)
		Click(Form.picMain)
		WaitFor(Function() Form.pnlOption.Visible, 5000)
		Form.cboMission.SelectedValue = Missions
		Click(Form.btnNext)
		WaitFor(Function() Form.pnlHowto.Visible, 5000)
		Click(Form.btnStart)
		If Fly Then WaitFor(Function() ProgressStat = ProgressStatValues.PlayingStage, 30000)
	End Sub

	''' <summary>Runs Action from a timer tick once Cond holds: the game's own waits pump messages,
	''' so it runs while a long step such as the ending is still going on.</summary>
	Friend Shared Sub WhenTrue(Cond As Func(Of Boolean), Action As Action)
		Dim tmr As New Timer With {.Interval = 100}
		AddHandler tmr.Tick, Sub()
								 If Cond() Then
									 tmr.Stop()
									 Action()
								 End If
							 End Sub
		tmr.Start()
	End Sub

	Friend ReadOnly Property Data As DataTable
		Get
			Return CType(Field("clsObjDt"), ObjectData).Table
		End Get
	End Property

	''' <summary>No object appears by chance.</summary>
	Friend Sub Quiet()
		For Each r As DataRow In Data.Rows
			r("Frequency") = 0
		Next
	End Sub

	''' <summary>The player inside one of the form's MusicPlayer fields.</summary>
	Friend Function Player(Name As String) As WMPLib.WindowsMediaPlayer
		Return PlayerOf(CType(Field(Name), MusicPlayer))
	End Function

	Friend Shared Function PlayerOf(Music As MusicPlayer) As WMPLib.WindowsMediaPlayer
		Return CType(GetType(MusicPlayer).GetField("wmpCtr", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Music), WMPLib.WindowsMediaPlayer)
	End Function

	Friend Function Field(Name As String) As Object
		Return GetType(frmMain).GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
	End Function

	Friend Sub SetField(Name As String, Value As Object)
		GetType(frmMain).GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Form, Value)
	End Sub

	Friend Function Invoke(Name As String, ParamArray Args As Object()) As Object
		Return GetType(frmMain).GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, Args)
	End Function

	Friend ReadOnly Property Mission As MissionStatistics
		Get
			Return CType(Field("MissionStat"), MissionStatistics)
		End Get
	End Property

	Friend ReadOnly Property Stats As GameStatistics
		Get
			Return CType(Field("GameStat"), GameStatistics)
		End Get
	End Property

	Friend ReadOnly Property Scenarios As Scenario()
		Get
			Return CType(Field("ScenarioData"), Scenario())
		End Get
	End Property

	Public Sub Dispose() Implements IDisposable.Dispose
		XDoTool("keyup Up Down space")
		If Not Form.IsDisposed Then Form.Close()
		Pump(200)
	End Sub

End Class
