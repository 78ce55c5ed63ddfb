Imports System.IO
Imports System.Windows

Imports MissionAttacker.MissionAttacker.modCommon


Public Class frmMain


#Region "宣言"

#Region "メンバー変数"

    ''' <summary>
    ''' Font collection built from embedded font bytes in SetBaseFont; WriteText takes its first
    ''' family for every string it draws, so no text can be written before SetBaseFont has run.
    ''' </summary>
    Private pfcReigaso As Drawing.Text.PrivateFontCollection    'オリジナルのフォントコレクション
    ''' <summary>
    ''' Unmanaged buffer that holds the font bytes registered with pfcReigaso; it stays IntPtr.Zero
    ''' until SetBaseFont allocates it.
    ''' </summary>
    Private ptReigaso As IntPtr = IntPtr.Zero                   'フォントデータのアンマネージメモリ

    ''' <summary>
    ''' Each of the three players is Nothing until first use and is disposed before a new one is
    ''' assigned, so at most one instance per field is alive.
    ''' </summary>
    Private mscOpening As MusicPlayer = Nothing     'オープニング用
    Private mscBGM As MusicPlayer = Nothing         'BGM用
    Private mscSE As MusicPlayer = Nothing          'SE用

    ''' <summary>
    ''' Created in InitGame; ExecMission reads every object's properties through it by DataKey and
    ''' walks its Table rows to decide what to spawn.
    ''' </summary>
    Private clsObjDt As ObjectData = Nothing        'オブジェクト定義データ

    ''' <summary>
    ''' One shared generator for mission types, target distances, spawn chances, spawn heights,
    ''' enemy fire and enemy vertical wobble.
    ''' </summary>
    Private objRnd As New Random        '乱数生成用

#End Region

#Region "定数"

    ''' <summary>
    ''' Mission-count choices: Key is the text shown in cboMission and Num is its value, so picking
    ''' "10" gives StageCount 10.
    ''' </summary>
    Private MissionOption() As ComboData = {
        New ComboData With {.Key = "1", .Num = 1, .Val = String.Empty},
        New ComboData With {.Key = "5", .Num = 5, .Val = String.Empty},
        New ComboData With {.Key = "10", .Num = 10, .Val = String.Empty}
    }

    ''' <summary>
    ''' BGM choices: Val is the resource name later passed to GetResFile; the "(オフ)" entry has an
    ''' empty Val, which StartMission and ShowEnding test to skip music entirely.
    ''' </summary>
    Private BGMOption() As ComboData = {
        New ComboData With {.Key = "(オフ)", .Num = 0, .Val = String.Empty},
        New ComboData With {.Key = "1) Raise your war-cry", .Num = 1, .Val = "gameBGM1"},
        New ComboData With {.Key = "2) 空中戦", .Num = 2, .Val = "gameBGM2"},
        New ComboData With {.Key = "3) FLAG", .Num = 3, .Val = "gameBGM3"}
    }

    ''' <summary>
    ''' Size of every composed frame; ClipBackImage builds a bitmap of this size, and ExecMission
    ''' uses its width to place new spawns just off the right edge and to check stacking.
    ''' </summary>
    Private SizeMain As Drawing.Size = New Drawing.Size(640, 400)      '基本サイズ
    Private sizeSelf As Drawing.Size = New Drawing.Size(64, 50)         '自機画像のサイズ

    ''' <summary>
    ''' One entry per mission, indexed by CurrStage - 1; GenerateScenario rebuilds it for each new
    ''' game.
    ''' </summary>
    Private ScenarioData() As Scenario = {}     'シナリオデータ

    ''' <summary>
    ''' CurrStage is the 1-based number of the mission in progress once StartMission has incremented
    ''' it, and MissionClear keeps one Result per mission at index CurrStage - 1.
    ''' </summary>
    Private GameStat As GameStatistics              'ゲーム全体の状況
    ''' <summary>
    ''' Reset by every StartMission; SelfPos is in world coordinates where X only grows as the plane
    ''' flies, while the plane itself is always drawn at screen X 40.
    ''' </summary>
    Private MissionStat As MissionStatistics        '実行中ミッションの状況

    ''' <summary>
    ''' Vertical source offset into the end_roll image; tmrEndRoll_Tick raises it by 1 per tick up
    ''' to 1100.
    ''' </summary>
    Private EndrollCount As Integer = 0     'エンドロールスクロールカウント
    ''' <summary>
    ''' Read by Wait to cut a wait short; it is set by closing, by the exit button and by ShowError.
    ''' </summary>
    Private EndFlag As Boolean = False      '終了フラグ

#End Region

#End Region

    ''' <summary>
    ''' ウィンドウの初期化を行います。
    ''' </summary>
    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        'オリジナルフォント定義
        SetBaseFont()

        'オープニング開始
        ProgressStat = ProgressStatValues.PlayingOpening
        ' PlayOpening blocks for the whole fade-in while pumping messages, and the state only
        ' becomes WaitingForStart after it returns, so keys and clicks during the fade are ignored
        ' by the KeyPress and Click handlers.
        PlayOpening()

        'スタート待ちへ
        ProgressStat = ProgressStatValues.WaitingForStart

    End Sub

    ''' <summary>
    ''' ウィンドウの終了化を行います。
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        'ゲーム終了フラグ
        EndFlag = True

        'オリジナルフォントの終了
        If Not (pfcReigaso Is Nothing) Then

            ' The collection is disposed before FreeHGlobal releases the memory it was built from.
            pfcReigaso.Dispose()

        End If

        'アンマネージメモリを開放する
        Runtime.InteropServices.Marshal.FreeHGlobal(ptReigaso)

        'オープニングBGMの終了
        If Not (mscOpening Is Nothing) Then

            mscOpening.Dispose()

        End If

        'BGMの終了
        If Not (mscBGM Is Nothing) Then

            mscBGM.Dispose()

        End If

        'SEの終了
        If Not (mscSE Is Nothing) Then

            mscSE.Dispose()

        End If

        'タイマーの終了
        tmrGame.Enabled = False
        ' Stopping both timers keeps ExecMission and ScrollEndroll from running against a form
        ' that is closing.
        tmrEndRoll.Enabled = False

        'BGMファイルの削除
        Try
            ' Deletes every file in the temp folder that matches the MsAt@ name pattern; any
            ' exception, such as a file that cannot be deleted, is swallowed so closing carries
            ' on.
            For Each strFile As String In IO.Directory.GetFiles(IO.Path.GetTempPath, "MsAt@*.*")
                IO.File.Delete(strFile)
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' 画面のキー押下イベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub frmMain_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress

        ' Any key starts the option menu, but only in WaitingForStart; flight controls are not
        ' handled here and are polled by GetKeyCommand instead.
        Select Case ProgressStat

            Case ProgressStatValues.WaitingForStart

                SelectOption()

            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' 画面のクリックイベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub picMain_Click(sender As Object, e As EventArgs) Handles picMain.Click

        ' A click on the picture does the same as a key press, and likewise only while waiting for
        ' the start.
        If ProgressStat = ProgressStatValues.WaitingForStart Then

            SelectOption()

        End If

    End Sub

    ''' <summary>
    ''' 次へボタンのクリックイベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnNext_Click(sender As Object, e As EventArgs) Handles btnNext.Click

        ' The state guard keeps a stray click from rewriting the options after the menu has been
        ' left.
        If ProgressStat = ProgressStatValues.OptionSelecting Then

            'オプション値の更新
            SelectedOption.StageCount = CInt(Val(cboMission.SelectedValue))
            ' cboBGM's value is the Val string of the chosen entry, so "(オフ)" gives an empty BGM
            ' name; the mission count line above converts the Num value back through Val and CInt.
            SelectedOption.BGM = cboBGM.SelectedValue.ToString
            SelectedOption.SE = chkSE.Checked

            'マウスカーソル上書き
            btnNext.Cursor = Cursors.Default

            'メニューの切り替え
            SwitchPanel(pnlOption, False)
            ' ShowHowTo sets ShowingHowTo, which is the state that makes the start button's
            ' handlers respond.
            ShowHowTo()

        End If

    End Sub

    ''' <summary>
    ''' 次へボタンにマウス移動イベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnNext_MouseHover(sender As Object, e As EventArgs) Handles btnNext.MouseHover

        ' The hover and leave handlers swap the button picture only while the button's own state
        ' is active, so the picture stays unchanged after the menu is left.
        If ProgressStat = ProgressStatValues.OptionSelecting Then

            'ボタンイメージの上書き
            btnNext.Image = GetResBitmap("button_next_over")

        End If

    End Sub

    ''' <summary>
    ''' 次へボタンからマウス離脱イベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnNext_MouseLeave(sender As Object, e As EventArgs) Handles btnNext.MouseLeave

        If ProgressStat = ProgressStatValues.OptionSelecting Then

            'ボタンイメージの上書き
            btnNext.Image = GetResBitmap("button_next")

        End If

    End Sub

    ''' <summary>
    ''' スタートボタンのクリックイベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click

        ' The state guard ensures InitGame runs once per game, only from the how-to screen.
        If ProgressStat = ProgressStatValues.ShowingHowTo Then

            'マウスカーソル上書き
            btnStart.Cursor = Cursors.Default

            'メニューの切り替え
            SwitchPanel(pnlHowto, False)

            'ゲームの状態を初期化
            InitGame()
            ' InitGame's error path calls ShowError, which closes the form; starting a mission on
            ' a disposed form would fail, so the handler stops here.
            If IsDisposed Then Exit Sub

            '最初のミッションを開始
            StartMission()

        End If

    End Sub

    ''' <summary>
    ''' スタートボタンにマウス移動イベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnStart_MouseHover(sender As Object, e As EventArgs) Handles btnStart.MouseHover

        If ProgressStat = ProgressStatValues.ShowingHowTo Then

            'ボタンイメージの上書き
            btnStart.Image = GetResBitmap("button_start_over")

        End If

    End Sub

    ''' <summary>
    ''' スタートボタンからマウス離脱イベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnStart_MouseLeave(sender As Object, e As EventArgs) Handles btnStart.MouseLeave

        If ProgressStat = ProgressStatValues.ShowingHowTo Then

            'ボタンイメージの上書き
            btnStart.Image = GetResBitmap("button_start")

        End If

    End Sub

    ''' <summary>
    ''' 次へボタンのクリックイベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnNextStage_Click(sender As Object, e As EventArgs) Handles btnNextStage.Click

        ' Only the result screen accepts this click; CloseMission sets ShowingResult just before
        ' adding and showing the button.
        If ProgressStat = ProgressStatValues.ShowingResult Then

            ' Releases the mouse, which Mono keeps on this button until the handler returns, so
            ' that the exit button and the help icon take clicks during the ending.
            btnNextStage.Capture = False

            'マウスカーソル上書き
            btnNextStage.Cursor = Cursors.Default

            'メニューの切り替え
            btnNextStage.Visible = False

            'BGM終了
            If Not (mscBGM Is Nothing) Then

                ' Any music still held is stopped and released; StartMission and ShowEnding both
                ' create new players afterwards.
                mscBGM.StopS()
                mscBGM.Dispose()

            End If

            'SE終了
            If Not (mscSE Is Nothing) Then

                mscSE.StopS()
                mscSE.Dispose()

            End If

            ' CurrStage equals the number of missions played so far, so with StageCount 5 the
            ' fifth result leads to the ending and results 1 to 4 lead to StartMission, which
            ' raises CurrStage to the next number.
            If GameStat.CurrStage = SelectedOption.StageCount Then

                '規定ミッション数完了

                'エンディングへ移行
                ShowEnding()

            Else

                '次のミッション開始
                StartMission()

            End If

        End If

    End Sub

    ''' <summary>
    ''' 次へボタンにマウス移動イベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnNextStage_MouseHover(sender As Object, e As EventArgs) Handles btnNextStage.MouseHover

        If ProgressStat = ProgressStatValues.ShowingResult Then

            'ボタンイメージの上書き
            btnNextStage.Image = GetResBitmap("button_next_over")

        End If

    End Sub

    ''' <summary>
    ''' 次へボタンからマウス離脱イベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnNextStage_MouseLeave(sender As Object, e As EventArgs) Handles btnNextStage.MouseLeave

        If ProgressStat = ProgressStatValues.ShowingResult Then

            'ボタンイメージの上書き
            btnNextStage.Image = GetResBitmap("button_next")

        End If

    End Sub

    ''' <summary>
    ''' 閉じるボタンのクリックイベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click

        ' The exit button is only active in the two ending states; ShowEnding is also where it is
        ' added to picMain and made visible.
        If (ProgressStat = ProgressStatValues.ShowingEnding) OrElse (ProgressStat = ProgressStatValues.ShowingEndroll) Then

            'ゲーム終了フラグ
            EndFlag = True
            ' Close raises FormClosing, which releases the font memory, the players and the temp
            ' files.
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' 閉じるボタンにマウス移動イベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnExit_MouseHover(sender As Object, e As EventArgs) Handles btnExit.MouseHover

        ' Same state guard as the click handler, so the hover picture only changes while the exit
        ' button is usable.
        If (ProgressStat = ProgressStatValues.ShowingEnding) OrElse (ProgressStat = ProgressStatValues.ShowingEndroll) Then

            'ボタンイメージの上書き
            btnExit.Image = GetResBitmap("button_exit_over")

        End If

    End Sub

    ''' <summary>
    ''' 閉じるボタンからマウス離脱イベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub btnExit_MouseLeave(sender As Object, e As EventArgs) Handles btnExit.MouseLeave

        If (ProgressStat = ProgressStatValues.ShowingEnding) OrElse (ProgressStat = ProgressStatValues.ShowingEndroll) Then

            'ボタンイメージの上書き
            btnExit.Image = GetResBitmap("button_exit")

        End If

    End Sub

    ''' <summary>
    ''' Webリンクのクリックイベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub lnkVer_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkVer.LinkClicked

        'ホームページの表示
        Process.Start("http://www.game-studio.example/")

    End Sub

    ''' <summary>
    ''' ヘルプのクリックイベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub picHelp_Click(sender As Object, e As EventArgs) Handles picHelp.Click

        'ヘルプの表示
        Help.ShowHelp(Me, Application.StartupPath & "\MissionAttacker.chm")


    End Sub

    ''' <summary>
    ''' ゲームのタイマーイベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub tmrGame_Tick(sender As Object, e As EventArgs) Handles tmrGame.Tick

        ' ExecMission returns True while the mission is still running; on False (a result was
        ' recorded or an error occurred) CloseMission shows the result, unless ExecMission's error
        ' path or its Wait let the form close.
        If ExecMission() = False AndAlso Not IsDisposed Then

            'ミッション終了
            CloseMission()

        End If

    End Sub

    ''' <summary>
    ''' エンドロールのタイマーイベントを処理します。
    ''' </summary>
    ''' <param name="sender">イベント発生元</param>
    ''' <param name="e">イベント引数</param>
    Private Sub tmrEndRoll_Tick(sender As Object, e As EventArgs) Handles tmrEndRoll.Tick

        'スクロール実行
        EndrollCount += 1
        ' Past 1100 the counter is held at 1100 and the timer stops, so the final end-roll
        ' position stays on screen.
        If EndrollCount > 1100 Then

            EndrollCount = 1100
            tmrEndRoll.Enabled = False

        End If

        ' Redraws on every tick, including the one that stops the timer, so the last frame drawn
        ' uses offset 1100.
        ScrollEndroll()

    End Sub

    ''' <summary>
    ''' オープニングを再生します。
    ''' </summary>
    Private Sub PlayOpening()

        ' Errors in the opening are only logged; the form still goes on to WaitingForStart
        ' afterwards.
        Try

            'フェードイン
            Dim iLoop As Single = 0
            Do

                Dim imgTarget As Drawing.Image = GetResBitmap("opening")

                ' The previous fade frame is released before a new one replaces it, so each step
                ' leaves only one frame bitmap alive.
                If Not (picMain.Image Is Nothing) Then

                    'すでに画像が表示されている場合はクリア
                    picMain.Image.Dispose()

                End If

                ' SetImageOpacity returns a new bitmap whose alpha is scaled by iLoop: 0 draws
                ' nothing, 1 draws the picture fully opaque.
                picMain.Image = SetImageOpacity(imgTarget, iLoop)

                ' Pumping messages lets each step paint and lets the window close mid-fade; the
                ' IsDisposed check then ends the loop.
                Application.DoEvents()
                If IsDisposed Then Exit Sub

                ' With steps of 0.02 from 0 to 1, the loop runs about 50 times at 40 ms each, so
                ' the fade takes about 2 seconds.
                Threading.Thread.Sleep(40)

                iLoop += 0.02F

            Loop While iLoop <= 1.0F

            'BGM再生開始
            mscOpening = New MusicPlayer(GetResFile("opBGM"), "mp3")
            ' The opening music loops until InitGame fades it out and releases it when the game
            ' starts.
            mscOpening.PlayLoop()

            'タイトル描画
            picMain.Image = GetResBitmap("opening")

            '上書き
            EmbedImage(GetResBitmap("title"), New Drawing.Point(80, 100))
            ' The title and guide are drawn straight into the freshly set opening picture at fixed
            ' positions.
            EmbedImage(GetResBitmap("guide"), New Drawing.Point(140, 240))

        Catch ex As Exception

            ' Logged with the method name as its source tag, as every catch block in this form
            ' does.
            WriteLog(ex.Message, "E", "PlayOpening")

        End Try

    End Sub

    ''' <summary>
    ''' メニュー操作を開始します。
    ''' </summary>
    Private Sub SelectOption()

        ' Runs each time the start screen is left, so the combo bindings and defaults are set up
        ' again on every call.
        Try

            'メニュー操作開始
            ProgressStat = ProgressStatValues.OptionSelecting

            ' The white background shows through the 40%-opacity opening picture, so it appears
            ' faded toward white behind the option panel.
            picMain.BackColor = Drawing.Color.White

            'メニュー表示
            picMain.Image = SetImageOpacity(GetResBitmap("opening"), 0.4)

            ' DisplayMember and ValueMember are set before DataSource so the combo binds Key for
            ' text and Num for value in a single pass.
            cboMission.DisplayMember = "Key"
            cboMission.ValueMember = "Num"
            cboMission.DataSource = MissionOption

            ' For BGM the value member is Val, the resource name, rather than the number.
            cboBGM.DisplayMember = "Key"
            cboBGM.ValueMember = "Val"
            cboBGM.DataSource = BGMOption

            ' Defaults: index 1 means 5 missions and the first BGM track, with sound effects
            ' switched on.
            cboMission.SelectedIndex = 1
            cboBGM.SelectedIndex = 1
            chkSE.Checked = True

            ' SwitchPanel places the option panel at (160, 80) on the picture and shows it.
            SwitchPanel(pnlOption, True)

        Catch ex As Exception

            WriteLog(ex.Message, "E", "SelectOption")

        End Try

    End Sub

    ''' <summary>
    ''' 操作説明を表示します。
    ''' </summary>
    Private Sub ShowHowTo()

        'メニュー表示
        ProgressStat = ProgressStatValues.ShowingHowTo
        ' The state change comes before the panel is shown, so the start button is already usable
        ' when the panel appears.
        SwitchPanel(pnlHowto, True)

    End Sub

    ''' <summary>
    ''' ゲーム初期化を行います。
    ''' </summary>
    Private Sub InitGame()

        ' Any failure here, including in GenerateScenario, is logged and then closes the form
        ' through ShowError.
        Try

            'BGM停止
            mscOpening.FadeOut(100, 2000)
            ' The opening player is faded, stopped and released; a later FormClosing skips it only
            ' if the field is Nothing, and this line does not clear the field.
            mscOpening.StopS()
            mscOpening.Dispose()

            '乱数でゲームのシナリオ生成
            GenerateScenario()

            ' CurrStage starts at 0 so the first StartMission makes it 1, and MissionClear gets
            ' exactly one slot per mission, indexes 0 to StageCount - 1.
            With GameStat

                'ミッション番号初期化
                .CurrStage = 0

                'ミッション結果初期化
                ReDim .MissionClear(0 To SelectedOption.StageCount - 1)

            End With

            ' A new ObjectData is built for every game, after the scenario has been generated.
            clsObjDt = New ObjectData

        Catch ex As Exception

            ' ShowError shows a message and closes the form; btnStart_Click checks IsDisposed
            ' right after InitGame returns.
            WriteLog(ex.Message, "E", "InitGame")
            ShowError()

        End Try

    End Sub

    ''' <summary>
    ''' シナリオのランダム生成を行います。
    ''' </summary>
    Private Sub GenerateScenario()

        'シナリオデータ生成
        ReDim ScenarioData(0 To SelectedOption.StageCount - 1)

        ' One scenario per selected mission, so the array length always matches MissionClear.
        For iStageNo As Integer = 0 To SelectedOption.StageCount - 1

            ' Next(1, 4) gives 1, 2 or 3 because its upper bound is exclusive: 1 is a torpedo
            ' against a battleship, 2 a bomb against a battleship, 3 a bomb against a base.
            ' Distance from Next(90, 151) is 90 to 150; ExecMission multiplies it by 160, so 120
            ' puts the target at world X 19200, which at 8 px per tick takes 2400 ticks to reach.
            With ScenarioData(iStageNo)

                'ミッションパターンのランダム決定
                .Type = objRnd.Next(1, 4)

                'ミッションパターンの生成
                Select Case .Type

                    Case 1

                        .Target = Targets.BattleShip
                        .ArmType = Arms.Torpedo

                    Case 2

                        .Target = Targets.BattleShip
                        .ArmType = Arms.Bomb

                    Case 3

                        .Target = Targets.Base
                        .ArmType = Arms.Bomb

                End Select

                'ターゲットまでの距離設定
                .Distance = objRnd.Next(90, 151)

            End With

        Next

    End Sub

    ''' <summary>
    ''' ミッションの初期化を行います。
    ''' </summary>
    Private Sub StartMission()

        ' Any error is logged together with the mission number and ends the game through
        ' ShowError.
        Try

            ' StartingStage matches none of the button guards, so no button reacts during the
            ' take-off sequence.
            ProgressStat = ProgressStatValues.StartingStage

            'ミッション番号の更新
            With GameStat

                ' The number is raised first, so every ScenarioData(CurrStage - 1) lookup below
                ' refers to this mission.
                .CurrStage += 1

            End With

            'ミッションの初期化
            With MissionStat

                ' One weapon per mission; the start position Y 45 matches the height where the
                ' take-off animation below leaves the plane.
                .HasArm = True                  '弾あり
                .SelfPos.X = 0                  '横座標は0
                .SelfPos.Y = 45                 '縦座標は上部45ピクセル

                'エネミージェネレーターの初期化
                .AlertStarted = False
                ' Both alert flags are cleared so the boss warning in ExecMission can fire again
                ' for this mission.
                .AlertEnded = False

                'オブジェクトリスト初期化
                .Objects = New List(Of ObjectStatistics)()

            End With

            'このミッションの背景確認
            Dim strObjType As String = If(ScenarioData(GameStat.CurrStage - 1).Target = Targets.Base, "base", "ship")
            ' The background is sampled at horizontal offsets from 0 up to 640, first here and
            ' later in the take-off loop and in ExecMission.
            Dim bmpBack As Drawing.Bitmap = GetResBitmap("back_" & strObjType)

            'ミッション画面の作成
            ClipBackImage(bmpBack, New Drawing.Point(0, 0))

            'アームの俯瞰イメージを決定
            Dim strObjTypeArm As String = If(ScenarioData(GameStat.CurrStage - 1).ArmType = Arms.Torpedo, "torpedo", "bomb")

            '自機の表示
            EmbedImage(GetResBitmap("self_level"), New Drawing.Point(140, 285))
            ' The plane sits on the ground at (140, 285), and the weapon picture is drawn over it
            ' at the same point.
            EmbedImage(GetResBitmap(strObjTypeArm & "_level"), New Drawing.Point(140, 285))

            'タイトルの表示
            WriteText(New Drawing.Point(273, 50), "ミッション " & GameStat.CurrStage.ToString, 16, Drawing.Brushes.Black)

            '指令メッセージの表示
            Dim iStrX As Integer = 192
            ' Mission type 3 moves its message 11 pixels further left, to 181 instead of 192.
            If ScenarioData(GameStat.CurrStage - 1).Type = 3 Then
                iStrX = 181
            End If

            ' The message picture name is built from the type, so type 2 loads "str_m2".
            EmbedImage(GetResBitmap("str_m" & ScenarioData(GameStat.CurrStage - 1).Type.ToString), New Drawing.Point(iStrX, 120))
            EmbedImage(GetResBitmap("target_" & strObjType), New Drawing.Point(270, 180))

            'BGM再生開始
            If SelectedOption.BGM.Equals(String.Empty) = False Then

                ' A player left over from the previous mission is stopped and released before the
                ' new track starts.
                If Not (mscBGM Is Nothing) Then

                    mscBGM.StopS()
                    mscBGM.Dispose()

                End If

                mscBGM = New MusicPlayer(GetResFile(SelectedOption.BGM), "mp3")
                mscBGM.PlayLoop()
                ' The mission track is turned down to 30 right after it starts looping.
                mscBGM.VolumeChange(30)

            End If

            ' Paints the briefing frame before the one-second pause.
            Application.DoEvents()

            ' The briefing stays on screen for one second; the form may close during the wait, so
            ' the method then stops.
            Wait(1000)
            If IsDisposed Then Exit Sub

            'SE終了
            If Not (mscSE Is Nothing) Then

                ' Any earlier effect is stopped and released before the take-off sound is created.
                mscSE.StopS()
                mscSE.Dispose()

            End If

            If SelectedOption.SE = True Then

                '離陸効果音の再生開始
                mscSE = New MusicPlayer(GetResFile("SE_liftup"), "mp3")
                ' Started asynchronously so the take-off animation runs while it plays.
                mscSE.PlayAsync()

            End If

            'ミッション開始
            For iLoop As Integer = 1 To 160

                '背景の移動
                ClipBackImage(bmpBack, New Drawing.Point(iLoop * 4, 0))

                ' The 160 frames of 50 ms last about 8 s, and the background scrolls 4 px per
                ' frame up to offset 640, the same offset ExecMission uses. Frames 1-30 stay on
                ' the ground at Y 285; frames 31-90 climb with Y = 405 - 4i (i 31 gives 281, i 90
                ' gives 45); frames 91-140 slide left with X = 40 + (140 - i) * 2 (i 91 gives 138,
                ' i 140 gives 40); frames 141-160 hold (40, 45), where ExecMission draws the
                ' plane.
                If iLoop <= 30 Then
                    '最初のレベルフライト中

                    EmbedImage(GetResBitmap("self_level"), New Drawing.Point(140, 285))
                    EmbedImage(GetResBitmap(strObjTypeArm & "_level"), New Drawing.Point(140, 285))

                ElseIf iLoop <= 90 Then
                    '上昇中

                    EmbedImage(GetResBitmap("self_up"), New Drawing.Point(140, 405 - iLoop * 4))
                    EmbedImage(GetResBitmap(strObjTypeArm & "_up"), New Drawing.Point(140, 405 - iLoop * 4))

                ElseIf iLoop <= 140 Then
                    '通常飛行中

                    EmbedImage(GetResBitmap("self_level"), New Drawing.Point(40 + (140 - iLoop) * 2, 45))
                    EmbedImage(GetResBitmap(strObjTypeArm & "_level"), New Drawing.Point(40 + (140 - iLoop) * 2, 45))

                Else

                    EmbedImage(GetResBitmap("self_level"), New Drawing.Point(40, 45))
                    EmbedImage(GetResBitmap(strObjTypeArm & "_level"), New Drawing.Point(40, 45))

                End If

                ' Because ClipBackImage replaces the whole canvas every frame, the briefing
                ' disappears once frame 80 has passed and it is no longer redrawn.
                If iLoop <= 80 Then

                    'タイトルの表示
                    WriteText(New Drawing.Point(273, 50), "ミッション " & GameStat.CurrStage.ToString, 16, Drawing.Brushes.Black)

                    '指令メッセージの表示
                    EmbedImage(GetResBitmap("str_m" & ScenarioData(GameStat.CurrStage - 1).Type.ToString), New Drawing.Point(iStrX, 120))
                    EmbedImage(GetResBitmap("target_" & strObjType), New Drawing.Point(270, 180))

                End If

                ' Each frame is painted through DoEvents; if the window has closed meanwhile, the
                ' sequence stops before the timer is enabled.
                Application.DoEvents()
                If IsDisposed Then Exit Sub

                Threading.Thread.Sleep(50)

            Next

            'ゲームオブジェクトの稼動開始
            tmrGame.Enabled = True

            ' The timer starts before the state becomes PlayingStage; both take effect together,
            ' since the next tick cannot run until this handler returns.
            ProgressStat = ProgressStatValues.PlayingStage

        Catch ex As Exception

            WriteLog(ex.Message, "E", "StartMission(#" & GameStat.CurrStage.ToString & ")")
            ShowError()

        End Try

    End Sub

    ''' <summary>
    ''' ミッションの処理を行います。
    ''' </summary>
    Private Function ExecMission() As Boolean

        ' Called on every tick; it returns True to keep flying and False once a result has been
        ' recorded or an error has been handled.
        Try

            'キー入力の処理
            Dim iDir As Integer = GetKeyCommand()
            ' GetKeyCommand returns Up, Down and Fire as OR-ed bit flags, and the movement
            ' direction starts as Level.
            Dim enmDir As MoveDirection = MoveDirection.Level
            ' Pressing up and down together cancels out and the plane flies level.
            If (iDir And MoveDirection.Up) = MoveDirection.Up AndAlso (iDir And MoveDirection.Down) = MoveDirection.Down Then

                '上下同時押しの場合は中立にする
                enmDir = MoveDirection.Level

            Else

                ' Up is taken only if the plane stays at Y 10 or lower on screen: at Y 12, 12 - 5
                ' = 7 < 10, so it stays level.
                If (iDir And MoveDirection.Up) = MoveDirection.Up AndAlso MissionStat.SelfPos.Y - 5 >= 10 Then

                    '上方向へ動作
                    enmDir = MoveDirection.Up

                End If

                ' Down is taken only if Y stays at most 300; at Y 298, 298 + 5 = 303 > 300, so it
                ' stays level.
                If (iDir And MoveDirection.Down) = MoveDirection.Down AndAlso MissionStat.SelfPos.Y + 5 <= 300 Then

                    '下方向へ動作
                    enmDir = MoveDirection.Down

                End If

            End If

            '自機の移動
            With MissionStat.SelfPos

                ' The world X of the plane grows by 8 on every tick whatever the input; the plane
                ' stays at screen X 40, so every object appears at AbsPos.X - SelfPos.X + 40.
                .X += 8

                Select Case enmDir

                    Case MoveDirection.Down

                        MissionStat.SelfPos.Y += 5

                    Case MoveDirection.Up

                        MissionStat.SelfPos.Y -= 5

                    Case MoveDirection.Level


                End Select

            End With

            'アームの種類
            Dim strObjTypeArm As String = If(ScenarioData(GameStat.CurrStage - 1).ArmType = Arms.Torpedo, "torpedo", "bomb")

            '弾発射キー押下
            If (iDir And MoveDirection.Fire) = MoveDirection.Fire AndAlso MissionStat.HasArm Then

                'SE終了
                If Not (mscSE Is Nothing) Then

                    ' The previous effect player is released before the drop sound replaces it.
                    mscSE.Dispose()

                End If

                If SelectedOption.SE = True Then

                    mscSE = New MusicPlayer(GetResFile("SE_drop"), "mp3")
                    mscSE.PlayAsync()

                End If

                '弾は無くなる
                MissionStat.HasArm = False

                'オブジェクトの追加
                Dim iX As Integer = MissionStat.SelfPos.X + If(strObjTypeArm.Equals("torpedo"), 15, 20)
                ' The weapon starts 15 (torpedo) or 20 (bomb) px ahead of the plane's world X and
                ' 40 px below it, with Count 0 and UtilFlag False so its movement starts from the
                ' beginning.
                Dim stat As New ObjectStatistics With {
                    .Count = 0,
                    .DataKey = strObjTypeArm,
                    .AbsPos = New Drawing.Point(iX, MissionStat.SelfPos.Y + 40),
                    .InitPos = .AbsPos,
                    .IsActive = True,
                    .UtilFlag = False
                }

                MissionStat.Objects.Add(stat)

            End If

            'すでに同じオブジェクトタイプのボスが生成されている場合は追加生成しない
            Dim blnAlreadyBoss As Boolean = False       'ボス生成済フラグ
            ' Any object whose data row has Boss = 1 counts, active or not, so once the boss has
            ' been added it is never added again in this mission.
            For Each objChkItem As ObjectStatistics In MissionStat.Objects

                If clsObjDt.IntVal(objChkItem.DataKey, "Boss") = 1 Then

                    blnAlreadyBoss = True
                    Exit For

                End If

            Next

            '終点にお馴染みのアレを追加
            Dim iDistance As Integer = ScenarioData(GameStat.CurrStage - 1).Distance * 20 * 8
            ' iDistance is the target's world X: Distance 120 × 20 × 8 = 19200.
            Dim strObjType As String = If(ScenarioData(GameStat.CurrStage - 1).Target = Targets.Base, "base", "ship")
            Dim iImgW As Integer = clsObjDt.IntVal("boss_" & strObjType, "ImgW")
            ' The boss is stored at world X iDistance - iImgW - 40, which puts it on screen at
            ' iDistance - SelfPos.X - iImgW, so iBossX is the boss's current screen X.
            Dim iBossX As Integer = iDistance - MissionStat.SelfPos.X - iImgW
            Dim iBossY As Integer = clsObjDt.IntVal("boss_" & strObjType, "LocY")
            ' The boss is added once its screen X lies between -iImgW and the picture width: with
            ' iDistance 19200, iImgW 200 and width 640 that happens when SelfPos.X passes 18360.
            If blnAlreadyBoss = False AndAlso (iBossX > -iImgW) AndAlso (iBossX < picMain.Width) Then

                'オブジェクトの追加
                Dim statBoss As New ObjectStatistics With {
                    .DataKey = "boss_" & strObjType,
                    .AbsPos = New Drawing.Point(iDistance - iImgW - 40, iBossY),
                    .InitPos = .AbsPos,
                    .IsActive = True
                }

                MissionStat.Objects.Add(statBoss)

            End If

            '確率でオブジェクトの生成
            For Each row As DataRow In clsObjDt.Table.Rows

                '弾ではないこと
                Dim iIntVal As Integer = CInt(row("ObjType"))
                ' Bullets are only created by enemy fire further down, never by random spawning.
                If iIntVal.Equals(ObjType.Bullet) Then

                    Continue For

                End If

                'ボスではないこと
                iIntVal = CInt(row("Boss"))
                ' Boss rows are handled above. Next, the row's StageType bits must share at least
                ' one bit with this mission's Target, or the row cannot appear in this mission.
                If iIntVal.Equals(0) = False Then

                    Continue For

                End If

                '出現ステージであること
                If (CInt(row("StageType")) And ScenarioData(GameStat.CurrStage - 1).Target) <= 0 Then

                    Continue For

                End If

                iIntVal = CInt(row("Multipliable"))
                ' Multipliable 0 allows at most one active object with this row's ID at a time.
                If iIntVal.Equals(0) Then

                    '１個限定

                    'すでに生成しているかどうか
                    Dim bExistsAlready As Boolean = False
                    For Each objChkItem As ObjectStatistics In MissionStat.Objects

                        If objChkItem.IsActive AndAlso objChkItem.DataKey.Equals(row("ID")) Then

                            bExistsAlready = True
                            Exit For

                        End If

                    Next

                    If bExistsAlready Then

                        Continue For

                    End If

                End If

                iIntVal = CInt(row("Stackable"))
                ' Stackable 0 blocks a new spawn while an active object of the same Group is still
                ' in the rightmost strip where spawns appear: with width 640 and ImgW 80, as long
                ' as it is more than 560 px ahead of the plane.
                If iIntVal.Equals(0) Then

                    '同画面重複なし

                    '画面上で重複していないこと
                    Dim bExistsAlready As Boolean = False
                    For Each objChkItem As ObjectStatistics In MissionStat.Objects

                        If objChkItem.IsActive AndAlso clsObjDt.StrVal(objChkItem.DataKey, "Group").Equals(row("Group").ToString) _
                            AndAlso ((objChkItem.AbsPos.X - MissionStat.SelfPos.X) > (SizeMain.Width - clsObjDt.IntVal(objChkItem.DataKey, "ImgW"))) Then

                            bExistsAlready = True
                            Exit For

                        End If

                    Next

                    If bExistsAlready Then

                        Continue For

                    End If

                End If

                '生成確率の処理
                iIntVal = clsObjDt.IntVal(row("ID").ToString, "ImgW")
                ' Ordinary spawns stop once SelfPos.X exceeds iDistance - width - boss width - own
                ' width, which keeps them out of the approach to the target. Frequency is per
                ' mille per tick: a value of 25 spawns on about 2.5% of ticks.
                If MissionStat.SelfPos.X <= (iDistance - picMain.Width - iImgW - iIntVal) AndAlso (objRnd.Next(1000) < CInt(row("Frequency"))) Then

                    '出現座標の定義
                    Dim pntObj As New Drawing.Point(MissionStat.SelfPos.X + SizeMain.Width, 0)
                    ' New objects start at the right edge, one screen width ahead of the plane;
                    ' fixed movers use their LocY, and the rest get a random Y from MinY up to
                    ' MaxY - 1, since Next excludes its upper bound.
                    iIntVal = CInt(row("MoveType"))
                    If iIntVal.Equals(MoveType.Fixed) Then

                        pntObj.Y = CInt(row("LocY"))

                    Else

                        pntObj.Y = objRnd.Next(CInt(row("MinY")), CInt(row("MaxY")))

                    End If

                    '生成！
                    Dim statRow As New ObjectStatistics With {
                        .DataKey = row("ID").ToString,
                        .AbsPos = pntObj,
                        .InitPos = .AbsPos,
                        .IsActive = True
                    }

                    MissionStat.Objects.Add(statRow)

                End If

            Next

            '動作を開始しているオブジェクトについて、攻撃処理を実施
            Dim lstBullet As New List(Of ObjectStatistics)
            ' New bullets go into lstBullet and are added after this loop, because adding to
            ' MissionStat.Objects while For Each walks it would throw.
            For Each myObj As ObjectStatistics In MissionStat.Objects

                If myObj.IsActive Then
                    '動作中

                    Select Case clsObjDt.IntVal(myObj.DataKey, "ObjType")

                        Case ObjType.Enemy_Plane
                            '敵機の場合は発砲

                            Dim strFireData As String = clsObjDt.StrVal(myObj.DataKey, "Fire")
                            ' Each active enemy plane with a Fire entry fires on about 5% of
                            ' ticks, at a random angle from FireRangeMin up to FireRangeMax - 1.
                            If (Not (strFireData.Equals(String.Empty))) AndAlso (objRnd.Next(100) < 5) Then

                                '弾オブジェクト生成
                                Dim statBullet As New ObjectStatistics With {
                                    .DataKey = strFireData,
                                    .AbsPos = New Drawing.Point(myObj.AbsPos.X + clsObjDt.IntVal(myObj.DataKey, "FirePosX"),
                                                                myObj.AbsPos.Y + clsObjDt.IntVal(myObj.DataKey, "FirePosY")),
                                    .InitPos = .AbsPos,
                                    .Angle = objRnd.Next(clsObjDt.IntVal(myObj.DataKey, "FireRangeMin"), clsObjDt.IntVal(myObj.DataKey, "FireRangeMax")),
                                    .IsActive = True
                                }

                                lstBullet.Add(statBullet)

                            End If

                    End Select

                End If

            Next

            '弾の生成
            For Each statWk As ObjectStatistics In lstBullet
                ' Bullets added here are moved in the movement pass below on the same tick.
                MissionStat.Objects.Add(statWk)
            Next

            '移動処理
            For iLst = 0 To MissionStat.Objects.Count - 1

                ' Each element is read into myObj, changed, and stored back by index at the end of
                ' the block, which is what keeps the changes when the element type is a structure.
                Dim myObj As ObjectStatistics = MissionStat.Objects(iLst)

                If myObj.IsActive Then
                    '動作中

                    Dim nextX As Integer = 0
                    Dim nextY As Integer = 0

                    ' The movement rule comes from the object's MoveType in ObjectData.
                    Select Case clsObjDt.IntVal(myObj.DataKey, "MoveType")

                        Case MoveType.Linear
                            '等速直線移動

                            If clsObjDt.IntVal(myObj.DataKey, "ObjType") = ObjType.Bullet Then
                                '弾の場合

                                Dim iFireForce As Integer = clsObjDt.IntVal(myObj.DataKey, "SpeedX")

                                ' Bullets fly at SpeedX in the direction Angle - 180 degrees:
                                ' Angle 150 gives -30°, and with SpeedX 10 that is wX = CInt(8.66)
                                ' = 9 and wY = -5, forward and upward each tick.
                                Dim radian As Double = ((myObj.Angle - 180) * Math.PI / 180)

                                Dim wX As Integer = CInt(iFireForce * Math.Cos(radian))
                                Dim wY As Integer = CInt(iFireForce * Math.Sin(radian))

                                nextX = myObj.AbsPos.X + wX
                                nextY = myObj.AbsPos.Y + wY

                            Else
                                '弾以外の場合

                                '横移動
                                nextX = myObj.AbsPos.X - clsObjDt.IntVal(myObj.DataKey, "SpeedX")

                                'コレでもかとタテ移動
                                If clsObjDt.IntVal(myObj.DataKey, "SpeedY") > 0 Then

                                    ' Objects with SpeedY > 0 steer toward the plane's height: a
                                    ' full step 85% of the time and half a step (integer division,
                                    ' 5 becomes 2) the rest of the time.
                                    Dim iSpeedY As Integer = clsObjDt.IntVal(myObj.DataKey, "SpeedY")

                                    ' A smaller Y is higher on screen, so SelfPos.Y > AbsPos.Y
                                    ' means the object is above the plane and moves down.
                                    If (MissionStat.SelfPos.Y > myObj.AbsPos.Y) Then

                                        '自機より上にいる
                                        If objRnd.Next(100) >= 15 Then

                                            '85/100の確率で下方向に移動
                                            nextY = myObj.AbsPos.Y + iSpeedY

                                        Else

                                            '15/100の確率で減速
                                            nextY = myObj.AbsPos.Y + (iSpeedY \ 2)

                                        End If

                                    ElseIf (MissionStat.SelfPos.Y < myObj.AbsPos.Y) Then

                                        '自機より下にいる
                                        If objRnd.Next(100) >= 15 Then

                                            '85/100の確率で上方向に移動
                                            nextY = myObj.AbsPos.Y - iSpeedY

                                        Else

                                            '15/100の確率で減速
                                            nextY = myObj.AbsPos.Y - (iSpeedY \ 2)

                                        End If

                                    Else

                                        '移動せず
                                        nextY = myObj.AbsPos.Y

                                    End If

                                    ' The steered height is clamped to the row's MinY..MaxY band.
                                    If nextY < clsObjDt.IntVal(myObj.DataKey, "MinY") Then

                                        nextY = clsObjDt.IntVal(myObj.DataKey, "MinY")

                                    End If

                                    If nextY > clsObjDt.IntVal(myObj.DataKey, "MaxY") Then

                                        nextY = clsObjDt.IntVal(myObj.DataKey, "MaxY")

                                    End If

                                Else

                                    ' Without vertical speed the object keeps its height.
                                    nextY = myObj.AbsPos.Y

                                End If

                            End If

                            '移動先座標を設定
                            myObj.AbsPos.X = nextX
                            myObj.AbsPos.Y = nextY

                        ' Up_Down objects advance 8 px in world X, the same as the plane, so they
                        ' keep their screen X while dropping by SpeedY^(Count/2) below their
                        ' start: with SpeedY 2, Count 0, 1, 3, 4, 10 give 1, 1, 3, 4, 32 px.
                        Case MoveType.Up_Down
                            'オシリコス移動
                            nextX = myObj.AbsPos.X + 8

                            Dim dNext As Integer = CInt(Math.Pow(clsObjDt.IntVal(myObj.DataKey, "SpeedY"), myObj.Count * 0.5F))
                            nextY = myObj.InitPos.Y + dNext

                            '移動先座標を設定
                            myObj.AbsPos.X = nextX
                            myObj.AbsPos.Y = nextY

                            'カウンタを更新
                            myObj.Count += 1

                        ' Feinting objects first fall with the same growing curve and then run
                        ' level, 4 px per tick ahead of the plane.
                        Case MoveType.Feinting
                            '対空ミサイル移動
                            nextX = myObj.AbsPos.X + 8

                            nextY = myObj.AbsPos.Y

                            If myObj.UtilFlag = False Then

                                Dim dNext As Integer = CInt(Math.Pow(clsObjDt.IntVal(myObj.DataKey, "SpeedY"), myObj.Count * 0.5F))
                                nextY = myObj.InitPos.Y + dNext

                                ' The fall ends when it goes more than 40 px below the start
                                ' (clamped to exactly start + 40) or reaches 335 (set to 340);
                                ' either way UtilFlag switches to the level run. With SpeedY 2 the
                                ' 40 px limit is passed at Count 11, when 2^5.5 rounds to 45.
                                If nextY - myObj.InitPos.Y > 40 Then

                                    nextY = myObj.InitPos.Y + 40
                                    myObj.UtilFlag = True

                                ElseIf nextY >= 335 Then

                                    nextY = 340
                                    myObj.UtilFlag = True

                                End If

                            Else

                                nextX += 4

                            End If

                            '移動先座標を設定
                            myObj.AbsPos.X = nextX
                            myObj.AbsPos.Y = nextY

                            'カウンタを更新
                            myObj.Count += 1

                    End Select

                    ' An object is deactivated once its right edge falls 40 px behind the plane's
                    ' world X (off the left edge of the screen), once it is more than one picture
                    ' width ahead, or once it is wholly above the top; deactivated objects stay in
                    ' the list and are skipped by every IsActive check.
                    With myObj.AbsPos

                        '過去オブジェクトは消す
                        If (.X + clsObjDt.IntVal(myObj.DataKey, "ImgW")) < (MissionStat.SelfPos.X - 40) Then

                            myObj.IsActive = False

                        End If

                        '右外に行ってしまったら消す
                        If .X > (MissionStat.SelfPos.X + picMain.Width) Then

                            myObj.IsActive = False

                        End If

                        '上外に行ってしまったら消す
                        If .Y < (-clsObjDt.IntVal(myObj.DataKey, "ImgH")) Then

                            myObj.IsActive = False

                        End If

                    End With

                    ' Stores the moved copy back into the list.
                    MissionStat.Objects(iLst) = myObj


                End If

            Next

            '当たり判定
            Dim enmResult As Result = Result.None

            '機体画像決定
            Dim strAlias As String = {"level", "up", "down"}(enmDir)

            'オブジェクトとの接触を判定
            For iLst = 0 To MissionStat.Objects.Count - 1

                Dim myObj As ObjectStatistics = MissionStat.Objects(iLst)

                ' Only active, hittable enemy objects are tested, using the sprite for the current
                ' direction; the plane and the carried weapon are both tested at SelfPos, which
                ' keeps the same world offset as on screen. The first contact destroys the plane
                ' and ends the scan. The array that picks that sprite is indexed by enmDir, so its
                ' order has to match the values of Level, Up and Down.
                If myObj.IsActive AndAlso clsObjDt.IntVal(myObj.DataKey, "Side") = Side.Enemy AndAlso clsObjDt.IntVal(myObj.DataKey, "Hittable") = 1 Then
                    'あたり判定対象

                    If HitTest(GetResBitmap("self_" & strAlias),
                        GetResBitmap(clsObjDt.StrVal(myObj.DataKey, "ImgResName")),
                        MissionStat.SelfPos, myObj.AbsPos) Then

                        '死亡
                        enmResult = Result.Destroyed
                        Exit For

                    End If

                    ' While the weapon is still carried, touching an enemy with it also counts as
                    ' the plane being destroyed.
                    If MissionStat.HasArm = True AndAlso HitTest(GetResBitmap(strObjTypeArm & "_" & strAlias),
                        GetResBitmap(clsObjDt.StrVal(myObj.DataKey, "ImgResName")),
                        MissionStat.SelfPos, myObj.AbsPos) Then

                        '死亡
                        enmResult = Result.Destroyed
                        Exit For

                    End If

                End If

            Next

            'アーム大破
            If enmResult = Result.None Then

                ' Only the first torpedo or bomb in the list decides anything, since every branch
                ' exits the loop. If there is no weapon result either, the mission fails once
                ' SelfPos.X passes iDistance.
                For iLst = 0 To MissionStat.Objects.Count - 1

                    Dim myObj As ObjectStatistics = MissionStat.Objects(iLst)

                    If myObj.DataKey.Equals("torpedo") Then

                        ' A torpedo that was deactivated by the off-screen rules has missed.
                        If myObj.IsActive = False Then

                            '陸地没
                            enmResult = Result.Failed
                            Exit For

                        ElseIf blnAlreadyBoss AndAlso HitTest(GetResBitmap("torpedo"),
                            GetResBitmap("boss_" & strObjType),
                            myObj.AbsPos, New Drawing.Point(iDistance - iImgW - 40, iBossY)) Then
                            '命中

                            If myObj.UtilFlag Then
                                'クリア

                                enmResult = Result.Cleared
                                myObj.IsActive = False

                            Else
                                '大破

                                enmResult = Result.Failed
                                myObj.DataKey = "arm_failed"
                                myObj.AbsPos.X += 5
                                myObj.AbsPos.Y += 5

                            End If

                            MissionStat.Objects(iLst) = myObj

                            Exit For

                        ElseIf myObj.UtilFlag AndAlso (myObj.AbsPos.Y < 335) Then
                            '通常状態へ

                            '大破
                            enmResult = Result.Failed
                            myObj.DataKey = "arm_failed"
                            myObj.AbsPos.X += 5
                            myObj.AbsPos.Y += 5

                            MissionStat.Objects(iLst) = myObj

                            'SE終了
                            If Not (mscSE Is Nothing) Then

                                mscSE.Dispose()

                            End If

                            If SelectedOption.SE = True Then

                                mscSE = New MusicPlayer(GetResFile("SE_destroyed"), "mp3")
                                mscSE.PlayAsync()

                            End If

                            Exit For

                        Else

                            ' A torpedo still falling gives no result yet.
                            Exit For

                        End If

                    ElseIf myObj.DataKey.Equals("bomb") Then

                        ' A bomb that was deactivated by the off-screen rules has missed.
                        If myObj.IsActive = False Then

                            '陸地没
                            enmResult = Result.Failed
                            Exit For

                        ElseIf blnAlreadyBoss AndAlso HitTest(GetResBitmap("bomb"),
                            GetResBitmap("boss_" & strObjType),
                            myObj.AbsPos, New Drawing.Point(iDistance - iImgW - 40, iBossY)) Then
                            '命中

                            enmResult = Result.Cleared
                            ' A bomb that hits the boss clears the mission and is removed from
                            ' drawing.
                            myObj.IsActive = False

                            MissionStat.Objects(iLst) = myObj

                            Exit For

                        ElseIf myObj.AbsPos.Y > picMain.Height Then
                            '通常状態へ

                            '大破
                            enmResult = Result.Failed
                            myObj.IsActive = False
                            MissionStat.Objects(iLst) = myObj

                            Exit For

                        Else

                            ' A bomb still falling gives no result yet.
                            Exit For

                        End If

                    End If

                Next

            End If

            'ターゲット通過
            If enmResult = Result.None AndAlso (MissionStat.SelfPos.X > iDistance) Then

                '未達成失敗
                enmResult = Result.Failed

            End If

            ' bwkAlertStarted decides whether the warning is drawn this tick; bwkAlertFinished is
            ' true only on the first alert tick and triggers the Morse sound once.
            Dim bwkAlertStarted As Boolean = False      '異変発生フラグ
            Dim bwkAlertFinished As Boolean = False     '異変終了フラグ

            'ボスのアラートを点滅させる処理
            If MissionStat.AlertEnded = False Then

                ' The warning starts 1600 px plus the boss width before the target and lasts 640
                ' px, 80 ticks: with iDistance 19200 and iImgW 200 it runs from 17400 to 18040,
                ' and the boss enters the screen 320 px later at 18360.
                Dim iAlertStart As Integer = iDistance - 640 - iImgW - 960
                Dim iAlertEnd As Integer = iAlertStart + 640

                If MissionStat.AlertStarted = False Then

                    If MissionStat.SelfPos.X >= iAlertStart Then

                        bwkAlertStarted = True
                        bwkAlertFinished = True
                        MissionStat.AlertStarted = True

                    End If

                Else

                    ' After the start the warning stays on until the plane passes iAlertEnd, then
                    ' AlertEnded makes sure it never returns in this mission.
                    If MissionStat.SelfPos.X <= iAlertEnd Then

                        bwkAlertStarted = True
                        bwkAlertFinished = False

                    Else

                        bwkAlertStarted = False
                        bwkAlertFinished = False
                        MissionStat.AlertEnded = True

                    End If

                End If

            End If

            '背景生成
            Dim bmpBack As Drawing.Bitmap = GetResBitmap("back_" & strObjType)

            ' During play the background is always the slice at offset 640, where the take-off
            ' scroll ended.
            ClipBackImage(bmpBack, New Drawing.Point(640, 0))

            '距離表示の定義
            Dim bmpScale As Drawing.Bitmap = GetResBitmap("scale_" & strObjType)
            EmbedImage(bmpScale, New Drawing.Point(430, 10))
            ' The progress marker moves 170 px across the scale: halfway, at SelfPos.X 9600 of
            ' 19200, it sits at 85 + 430 = 515.
            Dim iNowPos As Integer = MissionStat.SelfPos.X * 170 \ iDistance + 430
            EmbedImage(GetResBitmap("plane_for_scale"), New Drawing.Point(iNowPos, 10))

            'アームの残弾数を表示
            Dim bmpArm As Drawing.Bitmap = GetResBitmap("arm_ico_" & strObjTypeArm)
            EmbedImage(bmpArm, New Drawing.Point(385, 10))

            '弾切れ表示
            If MissionStat.HasArm = False Then

                ' The no_arm picture is drawn over the weapon icon once the weapon has been
                ' dropped.
                EmbedImage(GetResBitmap("no_arm"), New Drawing.Point(385, 10))

            End If

            '異変表示
            If enmResult = Result.None Then

                ' The warning is hidden on the tick that produces a result.
                If bwkAlertStarted Then

                    '動的アラートの表示
                    EmbedImage(GetResBitmap("message_close"), New Drawing.Point(120, 20))

                End If

            End If

            'オブジェクトの描画
            Dim lstObjType As Integer() = {ObjType.Friend_Plane, ObjType.Alert, ObjType.Enemy_Plane, ObjType.Bullet}
            ' Objects are drawn in layers by ObjType in this array order, so bullets end up on top
            ' of enemy planes; active objects of any other ObjType are not drawn in this pass.
            For Each it As Integer In lstObjType

                For Each myObj As ObjectStatistics In MissionStat.Objects

                    If (myObj.IsActive = True) AndAlso (clsObjDt.IntVal(myObj.DataKey, "ObjType") = it) Then

                        ' World coordinates become screen coordinates relative to the plane, which
                        ' is drawn at screen X 40.
                        Dim pntObjPos As New Drawing.Point(myObj.AbsPos.X - MissionStat.SelfPos.X + 40, myObj.AbsPos.Y)
                        EmbedImage(GetResBitmap(clsObjDt.StrVal(myObj.DataKey, "ImgResName")), pntObjPos)

                        ' The boss gets a target marker that blinks every 500 ms, placed
                        ' differently above a ship and beside a base, and a burning picture once
                        ' the mission is cleared.
                        If (clsObjDt.IntVal(myObj.DataKey, "Boss") = 1) Then
                            'ボスの目印表示

                            '目印標示
                            If GetBlinkStatus(500) Then

                                If strObjType.Equals("ship") Then

                                    EmbedImage(GetResBitmap("target_mark"), New Drawing.Point(iBossX, iBossY - 50))

                                Else

                                    EmbedImage(GetResBitmap("target_mark"), New Drawing.Point(iBossX - 35, iBossY - 15))

                                End If

                            End If

                            '処理終了後はボスに火災発生
                            If enmResult = Result.Cleared Then

                                EmbedImage(GetResBitmap(strObjType & "_burn"), New Drawing.Point(iBossX, iBossY))

                            End If

                        End If

                    End If

                Next

            Next

            '自機の描画
            Dim pntSelfPos As New Drawing.Point(40, MissionStat.SelfPos.Y)

            '機体描画
            If enmResult = Result.Destroyed Then
                '爆発中

                EmbedImage(GetResBitmap("self_burn_" & strAlias), pntSelfPos)

            Else

                ' The plane sprite matches the direction chosen this tick; the burning version is
                ' used only on the tick it is destroyed.
                EmbedImage(GetResBitmap("self_" & strAlias), pntSelfPos)

            End If

            ' The weapon is drawn on the plane only while it is still carried.
            If MissionStat.HasArm = True Then

                EmbedImage(GetResBitmap(strObjTypeArm & "_" & strAlias), pntSelfPos)

            End If

            '効果音を決定
            If SelectedOption.SE = True Then

                ' Each effect releases the previous player first; Destroyed and Cleared exclude
                ' each other, so at most one of these branches runs per tick.
                If enmResult = Result.Destroyed Then

                    'SE終了
                    If Not (mscSE Is Nothing) Then

                        mscSE.Dispose()

                    End If

                    mscSE = New MusicPlayer(GetResFile("SE_destroyed"), "mp3")
                    mscSE.PlayAsync()

                End If

                If enmResult = Result.Cleared Then

                    'SE終了
                    If Not (mscSE Is Nothing) Then

                        mscSE.Dispose()

                    End If

                    mscSE = New MusicPlayer(GetResFile("SE_bombed"), "mp3")
                    mscSE.PlayAsync()

                End If

                If enmResult = Result.None Then

                    ' The Morse sound plays once, on the first tick of the boss warning.
                    If bwkAlertFinished Then
                        'モールス信号

                        'SE終了
                        If Not (mscSE Is Nothing) Then

                            mscSE.Dispose()

                        End If

                        mscSE = New MusicPlayer(GetResFile("SE_morse"), "mp3")
                        mscSE.PlayAsync()

                    End If

                End If

            End If

            ' No result yet, so the timer goes on calling this method.
            If enmResult = Result.None Then

                Return True

            End If

            '戦績
            GameStat.MissionClear(GameStat.CurrStage - 1) = enmResult

            ' The timer is stopped before the 3-second pause, because Wait pumps messages and
            ' further ticks would otherwise run ExecMission again over the final frame.
            tmrGame.Enabled = False

            Wait(3000)

            ' False tells tmrGame_Tick to run CloseMission.
            Return False

        Catch ex As Exception

            WriteLog(ex.Message, "E", "ExecMission")
            ShowError()
            ' After ShowError the form is closing; tmrGame_Tick checks IsDisposed before calling
            ' CloseMission.
            Return False

        End Try

    End Function

    ''' <summary>
    ''' ミッション終了処理を行います。
    ''' </summary>
    Private Sub CloseMission()

        Try

            ' The timer is stopped again here, so CloseMission also leaves it off when reached
            ' through ExecMission's error path.
            tmrGame.Enabled = False

            ' ShowingResult is the state that btnNextStage's handlers wait for.
            ProgressStat = ProgressStatValues.ShowingResult

            'BGM終了
            If Not (mscBGM Is Nothing) Then

                mscBGM.StopS()
                mscBGM.Dispose()

            End If

            'SE終了
            If Not (mscSE Is Nothing) Then

                mscSE.StopS()
                mscSE.Dispose()

            End If

            'ミッション結果確認
            Dim strResult As String
            ' Anything other than Cleared, whether destroyed or failed, shows the "fail" screens
            ' and jingle.
            strResult = If(GameStat.MissionClear(GameStat.CurrStage - 1) = Result.Cleared, "clear", "fail")

            'SE開始
            If SelectedOption.SE Then

                Dim strFile As String = "jingle_" & strResult
                mscSE = New MusicPlayer(GetResFile(strFile), "mp3")
                mscSE.PlaySync()

            End If

            ' The light gray background shows through as the result picture fades.
            picMain.BackColor = Drawing.Color.LightGray

            'フェードアウト
            Dim iLoop As Single = 1.0F
            Do
                ' Checked before touching picMain.Image, which each step disposes and replaces.
                If IsDisposed Then Exit Sub

                '画像に遮光をかける
                Dim imgTarget As Drawing.Image = GetResBitmap("mission_" & strResult)

                ' The previous frame and the source picture are disposed, as in PlayOpening.
                picMain.Image.Dispose()
                ' Opacity goes from 1.0 down to 0.3 in steps of 0.01, about 71 frames of 50 ms, so
                ' the fade-out lasts about 3.5 seconds.
                picMain.Image = SetImageOpacity(imgTarget, iLoop)
                imgTarget.Dispose()

                Application.DoEvents()

                Threading.Thread.Sleep(50)

                iLoop -= 0.01F

            Loop While iLoop >= 0.3F

            '完了
            picMain.Invalidate()

            ' Drawn straight into the last faded frame, which stays on screen.
            WriteText(New Drawing.Point(260, 50), "ミッション " & GameStat.CurrStage.ToString, 16, Drawing.Brushes.Black)

            '結果
            EmbedImage(GetResBitmap("str_" & strResult), New Drawing.Point(240, 110))

            ' The result stays on screen for 3 seconds before the next button appears; the form
            ' may close during the wait.
            Wait(3000)
            If IsDisposed Then Exit Sub

            '次のミッションを表示
            picMain.Controls.Add(btnNextStage)
            ' The button is put on picMain so it shows above the picture, with its normal image
            ' and a hand cursor.
            btnNextStage.Image = GetResBitmap("button_next")
            btnNextStage.Visible = True
            btnNextStage.Cursor = Cursors.Hand

        Catch ex As Exception

            WriteLog(ex.Message, "E", "CloseMission")
            ShowError()

        End Try

    End Sub

    ''' <summary>
    ''' エンディングの処理を行います。
    ''' </summary>
    Private Sub ShowEnding()

        Try

            ' ShowingEnding lets the exit button react as soon as it is shown.
            ProgressStat = ProgressStatValues.ShowingEnding

            'BGM終了
            If Not (mscBGM Is Nothing) Then

                mscBGM.StopS()
                mscBGM.Dispose()

            End If

            '新しいBGMの再生
            If Not (SelectedOption.BGM.Equals(String.Empty)) Then

                ' The ending track plays only if the player chose any BGM.
                mscBGM = New MusicPlayer(GetResFile("edBGM"), "mp3")
                mscBGM.PlayLoop()

            End If

            'SE終了
            If Not (mscSE Is Nothing) Then

                mscSE.StopS()
                mscSE.Dispose()

            End If

            ' The ending background becomes the canvas for the whole results display.
            ClipBackImage(GetResBitmap("ending"), New Drawing.Point(0, 0))

            WriteText(New Drawing.Point(290, 30), "戦　績", 16, Drawing.Brushes.Black)
            ' Drawing into the bitmap does not repaint the picture box by itself, so each step of
            ' the ending calls Invalidate.
            picMain.Invalidate()

            Dim strClass As String = String.Empty

            Wait(1000)
            If IsDisposed Then Exit Sub

            ' A single mission shows one large result, ranked C if cleared and D otherwise.
            If SelectedOption.StageCount = 1 Then

                'ミッション数１の場合は大きく結果を表示
                EmbedImage(GetStatBitmap(1), New Drawing.Point(280, 80))
                picMain.Invalidate()

                strClass = If(GameStat.MissionClear(0) = Result.Cleared, "C", "D")

            Else

                'クリア数を集計
                Dim iMissionClear As Integer = 0

                '戦果表示
                For iStage As Integer = 1 To SelectedOption.StageCount

                    If GameStat.MissionClear(iStage - 1) = Result.Cleared Then

                        iMissionClear += 1

                    End If

                    ' Results are laid out five per row, 110 px apart and with 80 px between rows:
                    ' mission 7 is row 1, column 1, its number at (160, 165) and its picture at
                    ' (180, 160).
                    Dim iRow As Integer = (iStage - 1) \ 5
                    Dim iCol As Integer = (iStage - 1) Mod 5

                    WriteText(New Drawing.Point(50 + iCol * 110, 85 + iRow * 80), iStage.ToString, 14, Drawing.Brushes.Black)
                    EmbedImage(GetStatBitmap(iStage), New Drawing.Point(70 + iCol * 110, 80 + iRow * 80))
                    picMain.Invalidate()

                    ' Each mission's result appears one second after the previous one.
                    Wait(1000)
                    If IsDisposed Then Exit Sub

                Next

                '達成率に応じて評価を上げる
                Dim sngClearRatio As Single = CSng(iMissionClear) / SelectedOption.StageCount

                ' Ranks by clear ratio: 5 of 5 is A, 4 of 5 (0.8) B, 3 of 5 (0.6) C, 2 of 10 (0.2)
                ' D, 1 of 10 (0.1) E.
                If sngClearRatio >= 1 Then

                    strClass = "A"

                ElseIf sngClearRatio >= 0.8F Then

                    strClass = "B"

                ElseIf sngClearRatio >= 0.5F Then

                    strClass = "C"

                ElseIf sngClearRatio >= 0.2F Then

                    strClass = "D"

                Else

                    strClass = "E"

                End If

            End If

            Wait(1500)
            If IsDisposed Then Exit Sub

            ' The rank picture is chosen by letter, for example "classB".
            EmbedImage(GetResBitmap("class" & strClass), New Drawing.Point(260, 230))

            WriteText(New Drawing.Point(260, 230 + 32), "Class-" & strClass, 12, Drawing.Brushes.SlateBlue)
            ' The star count is 69 minus the letter's character code: A (65) gives 4 stars, B 3, C
            ' 2, D 1 and E none.
            WriteText(New Drawing.Point(260, 230 + 50), New String("★"c, 69 - Asc(strClass)), 12, Drawing.Brushes.Yellow)

            picMain.Invalidate()

            '評価用のオルゴール音
            If SelectedOption.SE Then

                mscSE = New MusicPlayer(GetResFile("SE_stat"), "mp3")
                mscSE.PlaySync()

            End If

            ' The rank stays on screen for 10 seconds before the exit button appears.
            Wait(10000)
            If IsDisposed Then Exit Sub

            'SE終了
            If Not (mscSE Is Nothing) Then

                mscSE.Dispose()

            End If

            '閉じるボタン表示
            picMain.Controls.Add(btnExit)
            ' The exit button is added to picMain and shown; it already reacts because the state
            ' is ShowingEnding.
            btnExit.Visible = True

            picMain.Invalidate()

            ' After a further 30 seconds the end roll starts on its own.
            Wait(30000)
            If IsDisposed Then Exit Sub

            'エンドロールスクロール開始
            EndrollCount = 0
            ' The counter is reset before the timer starts, so every scroll starts from the top of
            ' the end roll.
            tmrEndRoll.Enabled = True
            ProgressStat = ProgressStatValues.ShowingEndroll

        Catch ex As Exception

            WriteLog(ex.Message, "E", "ShowEnding")
            ShowError()

        End Try

    End Sub

    ''' <summary>
    ''' エンドロールスクロールの処理を行います。
    ''' </summary>
    Private Sub ScrollEndroll()

        'エンドロールスクロール
        ClipBackImage(GetResBitmap("ending"), New Drawing.Point(0, 0))

        ' Every tick redraws the background and a 480x296 window of end_roll taken from Y =
        ' EndrollCount, so the roll scrolls 1 px per tick and, at the cap of 1100, shows its rows
        ' 1100 to 1395.
        EmbedClippedImage(GetResBitmap("end_roll"), New Drawing.Point(80, 20), New Drawing.Point(0, EndrollCount), New Drawing.Size(480, 296))

    End Sub

    ''' <summary>
    ''' 画面のフォントを再設定します
    ''' </summary>
    Private Sub SetBaseFont()

        'フォントデータを読み込む
        Dim DataByte() As Byte = My.Resources.ReigasoFont
        ' Copies the font bytes to unmanaged memory for AddMemoryFont; the collection uses that
        ' memory until it is disposed, so both are released in FormClosing.
        ptReigaso = Runtime.InteropServices.Marshal.AllocHGlobal(Runtime.InteropServices.Marshal.SizeOf(GetType(Byte)) * DataByte.Length)
        ' On failure the error is logged and the form is closed, since WriteText cannot draw text
        ' without the collection.
        Try

            '文字データをコピーする
            Runtime.InteropServices.Marshal.Copy(DataByte, 0, ptReigaso, DataByte.Length)

            'フォントコレクションを作成する
            pfcReigaso = New Drawing.Text.PrivateFontCollection()

            'フォントとして認識
            pfcReigaso.AddMemoryFont(ptReigaso, DataByte.Length)

        Catch ex As Exception

            WriteLog(ex.Message, "E", "SetBaseFont")
            ShowError()

        End Try

    End Sub

    ''' <summary>
    ''' 指定したイメージの透過度設定を行います。
    ''' </summary>
    ''' <param name="img">対象のイメージ</param>
    ''' <param name="Value">指定する透過度</param>
    ''' <returns>透過度を設定した画像</returns>
    Private Function SetImageOpacity(img As Drawing.Image, Value As Single) As Drawing.Image

        ' A new bitmap the size of the source is drawn through a color matrix that leaves color
        ' unchanged and multiplies alpha by Value: 0.4 turns an opaque pixel's 255 into 102. The
        ' source is not disposed, and the caller owns the returned bitmap.
        Dim bmp As Drawing.Bitmap = New Drawing.Bitmap(img.Width, img.Height)
        Using g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
            Dim cm As New Drawing.Imaging.ColorMatrix()
            cm.Matrix00 = 1
            cm.Matrix11 = 1
            cm.Matrix22 = 1
            cm.Matrix33 = Value
            cm.Matrix44 = 1
            Using ia As New Drawing.Imaging.ImageAttributes()
                ia.SetColorMatrix(cm)
                g.DrawImage(img, New Drawing.Rectangle(0, 0, img.Width, img.Height),
                            0, 0, img.Width, img.Height, Drawing.GraphicsUnit.Pixel, ia)
            End Using
        End Using

        Return bmp

    End Function

    ''' <summary>
    ''' 画像を描画します。
    ''' </summary>
    ''' <param name="Src">描画するビットマップ</param>
    ''' <param name="Location">描画する位置の左上隅座標</param>
    Private Sub EmbedImage(Src As Drawing.Bitmap, Location As Drawing.Point)

        ' Draws the whole source at 1:1 scale with its top-left at Location, blending by alpha
        ' over what is already in picMain.Image, so a frame must exist before this is called.
        Using g As Drawing.Graphics = Drawing.Graphics.FromImage(picMain.Image)
            Dim drSz As New Drawing.Size(Src.Width, Src.Height)
            g.DrawImage(Src, New Drawing.Rectangle(Location, drSz), New Drawing.Rectangle(New Drawing.Point(0, 0), drSz), Drawing.GraphicsUnit.Pixel)
        End Using

    End Sub

    ''' <summary>
    ''' 一部を切り抜いた画像を描画します。
    ''' </summary>
    ''' <param name="src">描画するビットマップ</param>
    ''' <param name="DestLoc">描画する宛先の座標（左上隅を基準とする）</param>
    ''' <param name="SrcLoc">描く元の座標（左上隅を基準とする）</param>
    ''' <param name="Sz">描く大きさ</param>
    Private Sub EmbedClippedImage(src As Drawing.Bitmap, DestLoc As Drawing.Point, SrcLoc As Drawing.Point, Sz As Drawing.Size)

        ' Copies the Sz-sized block of src starting at SrcLoc to DestLoc on the current frame, at
        ' 1:1 scale.
        Using g As Drawing.Graphics = Drawing.Graphics.FromImage(picMain.Image)

            Dim szWk As New Drawing.Size(Sz.Width, Sz.Height)
            If DestLoc.X + szWk.Width > picMain.Width Then

                'はみ出し回避
                szWk.Width = picMain.Width - DestLoc.X

            End If

            If DestLoc.Y + szWk.Height > picMain.Height Then

                'はみ出し回避
                szWk.Height = picMain.Height - DestLoc.Y

            End If

            g.DrawImage(src, New Drawing.Rectangle(DestLoc, Sz), New Drawing.Rectangle(SrcLoc, Sz), Drawing.GraphicsUnit.Pixel)

        End Using

    End Sub

    ''' <summary>
    ''' 表示領域に背景画像の表示を行います。
    ''' </summary>
    ''' <param name="src">描画するビットマップ</param>
    ''' <param name="BasePos">背景の基準座標（左上隅を基準とする）</param>
    Private Sub ClipBackImage(src As Drawing.Bitmap, BasePos As Drawing.Point)

        ' The previous frame is released before a new one replaces it, since every frame of the
        ' game starts here.
        If Not (picMain.Image Is Nothing) Then

            picMain.Image.Dispose()

        End If

        picMain.Image = New Drawing.Bitmap(SizeMain.Width, SizeMain.Height)
        Using g As Drawing.Graphics = Drawing.Graphics.FromImage(picMain.Image)

            ' Copies the 640x400 window of src that starts at BasePos to the top-left of the new
            ' frame: BasePos (640, 0) takes source columns 640 to 1279.
            g.DrawImage(src, New Drawing.Rectangle(New Drawing.Point(0, 0), SizeMain), New Drawing.Rectangle(BasePos, SizeMain), Drawing.GraphicsUnit.Pixel)

        End Using

    End Sub

    ''' <summary>
    ''' 戦績用の画像を取得します。
    ''' </summary>
    ''' <param name="StageNo">描画するミッションの番号</param>
    ''' <returns>戦績用ビットマップ（Bitmap）</returns>
    Private Function GetStatBitmap(StageNo As Integer) As Drawing.Bitmap

        Dim bmpRet As Drawing.Bitmap = Nothing

        ' Picks the stat picture by result: Destroyed gives stat_fail_self, Cleared gives
        ' stat_clear_ship or stat_clear_base, Failed gives stat_fail_ship or stat_fail_base.
        Dim strObjType As String = If(ScenarioData(StageNo - 1).Target = Targets.BattleShip, "ship", "base")
        Dim strResult As String = String.Empty

        Select Case GameStat.MissionClear(StageNo - 1)

            Case Result.Destroyed

                strResult = "fail_self"

            Case Result.Cleared

                strResult = "clear_" & strObjType

            Case Result.Failed

                strResult = "fail_" & strObjType

        End Select

        ' The top-left 80x40 of that picture is copied into a new bitmap that the caller owns.
        bmpRet = New Drawing.Bitmap(80, 40)
        Using g As Drawing.Graphics = Drawing.Graphics.FromImage(bmpRet)

            g.DrawImage(GetResBitmap("stat_" & strResult), New Drawing.Rectangle(New Drawing.Point(0, 0), New Drawing.Size(80, 40)), New Drawing.Rectangle(New Drawing.Point(0, 0), New Drawing.Size(80, 40)), Drawing.GraphicsUnit.Pixel)

        End Using

        Return bmpRet

    End Function

    ''' <summary>
    ''' テキストの書き込みを行います。
    ''' </summary>
    ''' <param name="Location">描画する位置の左上隅座標</param>
    ''' <param name="Text">書き込む文字列</param>
    ''' <param name="FontSize">文字の大きさ</param>
    ''' <param name="Color">書き込みに使用するブラシ</param>
    Private Sub WriteText(Location As Drawing.Point, Text As String, FontSize As Single, Color As Drawing.Brush)

        ' The font is built in the requested size from the first family of the private collection
        ' and disposed together with the Graphics after the one string is drawn.
        Using g As Drawing.Graphics = Drawing.Graphics.FromImage(picMain.Image),
              fnt As New Drawing.Font(pfcReigaso.Families(0), FontSize)
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
            g.DrawString(Text, fnt, Color, Location)
        End Using

    End Sub

    ''' <summary>
    ''' パネルの表示・非表示を切り替えます。
    ''' </summary>
    ''' <param name="Panel">処理対象のパネルコントロール</param>
    ''' <param name="Show">表示の場合True</param>
    Private Sub SwitchPanel(Panel As Windows.Forms.Panel, Show As Boolean)

        ' The panel gets the same fixed position whether it is being shown or hidden.
        Panel.Left = 160
        Panel.Top = 80
        Panel.Visible = Show

    End Sub

    ''' <summary>
    ''' エラーメッセージを出力します
    ''' </summary>
    Private Sub ShowError()

        ' The modal message box runs first; then EndFlag ends any pending Wait, the timers stop,
        ' and Close runs FormClosing, so callers check IsDisposed after this returns.
        MsgBox("内部エラーのため実行を終了します", MsgBoxStyle.Critical, "エラー")

        EndFlag = True
        tmrGame.Enabled = False
        tmrEndRoll.Enabled = False

        Me.Close()

    End Sub

    ''' <summary>
    ''' キーの押下状況を返します。
    ''' </summary>
    ''' <returns>押下しているキー情報</returns>
    Private Function GetKeyCommand() As Integer

        ' Polls the current keyboard state at each tick instead of relying on key events, so held
        ' keys keep acting. Up is the arrow key, NumPad8 or Q; Down is the arrow key, NumPad2 or
        ' Z; the flags are combined with Or.
        Dim iRet As Integer = 0

        If Input.Keyboard.IsKeyDown(Input.Key.Up) OrElse Input.Keyboard.IsKeyDown(Input.Key.NumPad8) OrElse Input.Keyboard.IsKeyDown(Input.Key.Q) Then

            iRet = iRet Or MoveDirection.Up

        End If

        If Input.Keyboard.IsKeyDown(Input.Key.Down) OrElse Input.Keyboard.IsKeyDown(Input.Key.NumPad2) OrElse Input.Keyboard.IsKeyDown(Input.Key.Z) Then

            iRet = iRet Or MoveDirection.Down

        End If

        ' Fire is reported only while the weapon is still carried.
        If MissionStat.HasArm AndAlso Input.Keyboard.IsKeyDown(Input.Key.Space) Then

            iRet = iRet Or MoveDirection.Fire

        End If

        Return iRet

    End Function

    ''' <summary>
    ''' オブジェクト状況を返します
    ''' </summary>
    ''' <returns>オブジェクト状況</returns>
    Private Function GetObjStat(Index As Integer, ParamName As String) As Object

        Dim objRet As Object

        ' An index past the end of the object list gives Nothing; otherwise the property is read
        ' from ObjectData by the object's DataKey.
        If Index >= MissionStat.Objects.Count Then

            objRet = Nothing

        Else

            objRet = clsObjDt.Item(MissionStat.Objects(Index).DataKey, ParamName)

        End If

        Return objRet

    End Function

    ''' <summary>
    ''' あたり判定を行います。
    ''' </summary>
    ''' <param name="bmpSelf">自分のビットマップ</param>
    ''' <param name="bmpHazard">標的のビットマップ</param>
    ''' <param name="pntSelf">自分のビットマップ座標</param>
    ''' <param name="pntHazard">標的のビットマップ座標</param>
    ''' <returns>標的が自分に接触していればTrue</returns>
    Private Function HitTest(bmpSelf As Drawing.Bitmap, bmpHazard As Drawing.Bitmap, pntSelf As Drawing.Point, pntHazard As Drawing.Point) As Boolean

        ' Tests for contact at pixel level: both pictures have to be at least partly opaque at the
        ' same place, not just have overlapping bounds.
        Dim bRet As Boolean = False

        'Hazardの左上座標の相対スキャン範囲を計算
        Dim pntHazRel As New Drawing.Point(pntHazard.X - pntSelf.X, pntHazard.Y - pntSelf.Y)

        'オーバーラップしない場合
        If (pntHazRel.X > bmpSelf.Width) OrElse (pntHazRel.Y > bmpSelf.Height) OrElse
                (pntHazRel.X < (-bmpHazard.Width)) OrElse (pntHazRel.Y < (-bmpHazard.Height)) Then

            bRet = False
            Return bRet

        End If

        ' The overlap rectangle is worked out in self's coordinates (pntScanStart, sizeScan) and
        ' in the hazard's (pntHazScanStart). Example: self 64x50, hazard 30x20 at relative (50,
        ' -5) gives self start (50, 0), hazard start (0, 5), width 64 - 50 = 14 and height -5 + 20
        ' - 0 = 15.
        Dim pntScanStart As New Drawing.Point(0, 0)     'Selfを基準としたスキャン開始位置
        Dim sizeScan As New Drawing.Size(0, 0)          'Selfを基準としたスキャン範囲サイズ

        '衝突範囲の左上座標
        pntScanStart = pntHazRel
        If pntScanStart.X < 0 Then
            'Self上に存在

            pntScanStart.X = 0

        End If
        If pntScanStart.Y < 0 Then
            'Self上に存在

            pntScanStart.Y = 0

        End If

        Dim pntHazScanStart As New Drawing.Point(0, 0)

        'Hazard上のX座標
        pntHazScanStart.X = pntScanStart.X - pntHazRel.X
        If pntHazScanStart.X < 0 Then
            'Hazard上に存在

            pntHazScanStart.X = 0

        End If

        'Hazard上のY座標
        pntHazScanStart.Y = pntScanStart.Y - pntHazRel.Y
        If pntHazScanStart.Y < 0 Then
            'Hazard上に存在

            pntHazScanStart.Y = 0

        End If

        '衝突範囲のサイズ
        If pntHazRel.X + bmpHazard.Width > bmpSelf.Width Then
            'Selfからはみ出す

            sizeScan.Width = bmpSelf.Width - pntScanStart.X

        Else

            sizeScan.Width = pntHazRel.X + bmpHazard.Width - pntScanStart.X

        End If

        If pntHazRel.Y + bmpHazard.Height > bmpSelf.Height Then
            'Selfからはみ出す

            sizeScan.Height = bmpSelf.Height - pntScanStart.Y

        Else

            sizeScan.Height = pntHazRel.Y + bmpHazard.Height - pntScanStart.Y

        End If

        '衝突判定
        For iScanX As Integer = 0 To sizeScan.Width - 1

            ' Each overlapping pixel is read from both bitmaps, so the cost grows with the overlap
            ' area.
            For iScanY As Integer = 0 To sizeScan.Height - 1

                Dim bAlpha As Byte = bmpSelf.GetPixel(pntScanStart.X + iScanX, pntScanStart.Y + iScanY).A
                Dim bAlpha2 As Byte = bmpHazard.GetPixel(pntHazScanStart.X + iScanX, pntHazScanStart.Y + iScanY).A

                ' Contact means both pixels have alpha above 128; the first such pixel ends the
                ' scan.
                If (bAlpha > 128) AndAlso (bAlpha2 > 128) Then
                    '両オブジェクトの透過度が半透明ラインを超えた場合に接触とみなし
                    '基本１度Trueが返ったら処理終了

                    '衝突検知
                    bRet = True
                    Return bRet

                End If

            Next

        Next

        '衝突なし
        Return bRet

    End Function

    ''' <summary>
    ''' 点滅状態を返します。
    ''' </summary>
    ''' <param name="msecInterval">点滅間隔（ミリ秒）</param>
    ''' <returns>Trueの場合点灯</returns>
    Private Function GetBlinkStatus(Optional ByVal msecInterval As Integer = 500) As Boolean

        ' Alternates on and off every msecInterval: with 500, TickCount mod 1000 below 500 is on,
        ' so the marker shows for half of each second.
        Return (Environment.TickCount Mod (msecInterval * 2)) < msecInterval

    End Function

    ''' <summary>
    ''' 指定時間（ミリ秒）待機します。
    ''' </summary>
    ''' <param name="MSec">待機時間（ミリ秒）</param>
    Private Sub Wait(MSec As Integer)

        ' Busy-waits while pumping messages so the window stays responsive. EndFlag, set by
        ' closing or by an error, ends the wait early; callers stop once the form is disposed.
        Dim iEnd As Integer = Environment.TickCount + MSec
        Do

            Application.DoEvents()

        Loop While EndFlag = False AndAlso Environment.TickCount < iEnd

    End Sub

End Class
