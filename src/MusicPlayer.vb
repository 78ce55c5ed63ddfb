Imports System.Threading
Imports System.IO
Imports System.Runtime.InteropServices
Imports WMPLib

Public Class MusicPlayer
	Implements IDisposable

#Region "定数定義"
	Enum StatusValue
		NotReady = -1
		Ready = 0
		Playing = 1
	End Enum

	Enum PlayFlags
		Sync = 0
		Async = 1
		Looping = 2
	End Enum

#End Region

#Region "プライベートメンバ"
	Private wmpCtr As WindowsMediaPlayer = Nothing
	Private TempFile As String = String.Empty
	Private FileExt As String = String.Empty

	Private P_SoundData As Byte() = New Byte() {}
	Private P_Status As StatusValue = StatusValue.NotReady

#End Region

#Region "プロパティ"
	Public WriteOnly Property SoundData As Byte()
		Set(value As Byte())
			P_SoundData = value
		End Set
	End Property
	Public ReadOnly Property Status As StatusValue
		Get
			Status = P_Status
		End Get
	End Property

#End Region

#Region "コンストラクタ・デストラクタ"
	''' <summary>
	''' Ext is used as the temp file's extension and is given without the dot.
	''' </summary>
	Public Sub New(Data As Byte(), Optional Ext As String = "mp3")
		P_SoundData = Data
		FileExt = Ext
		P_Status = StatusValue.Ready
	End Sub

#End Region


#Region "メソッド定義"
	Public Sub Dispose() Implements IDisposable.Dispose
		' 既存再生中なら停止する
		If P_Status = StatusValue.Playing Then StopS()

		' データ本体破棄
		If P_SoundData IsNot Nothing Then P_SoundData = Nothing

		' プレイヤを閉じてファイルを放す
		If wmpCtr IsNot Nothing Then wmpCtr.close()

		' ファイルが残っていたら消す
		If File.Exists(TempFile) Then File.Delete(TempFile)
		TempFile = String.Empty
		' With the data cleared, later Play calls do nothing.
		P_Status = StatusValue.NotReady
	End Sub

	' 同期再生
	Public Sub PlaySync()
		Play(PlayFlags.Sync)
	End Sub

	' 非同期再生
	Public Sub PlayAsync()
		Play(PlayFlags.Async)
	End Sub

	' リピート再生
	Public Sub PlayLoop()
		Play(PlayFlags.Looping)
	End Sub

	' 一時停止
	Public Sub Pause()
		' 再生していれば一時停止
		If wmpCtr IsNot Nothing AndAlso Status = StatusValue.Playing Then
			wmpCtr.controls.pause()
		End If
	End Sub

	' 一時停止解除
	Public Sub Unpause()
		If wmpCtr IsNot Nothing Then wmpCtr.controls.play()
	End Sub

	' 音量設定
	Public Sub VolumeChange(Level As Integer) ' 0-100
		' The player exists only after a Play call, so calling this earlier changes nothing.
		If wmpCtr IsNot Nothing Then
			If Level < 0 Then Level = 0
			If Level > 100 Then Level = 100
			wmpCtr.settings.volume = Level
		End If
	End Sub

	' フェードアウト
	Public Sub FadeOut(Optional BaseLevel As Integer = 100,
					   Optional SpanMsec As Integer = 2000)
		' オブジェクトがなければなし
		If wmpCtr Is Nothing Then Exit Sub

		' Sleep(50)（0.05秒）に対し、どのくらいループが必要なのか逆算
		Dim LoopCount As Integer = SpanMsec \ 50
		' A span under 50 ms still gets one step.
		If LoopCount < 1 Then LoopCount = 1

		' ボリュームを下げる幅
		Dim Span As Single = BaseLevel / LoopCount

		' ただのループ
		If Span < 1 Then Span = 1
		' Blocks the calling thread for about SpanMsec, and DoEvents keeps the form handling
		' messages between steps. With the defaults there are 40 steps of 2.5, so the volume goes
		' from 98 down to 0.
		For I As Integer = 1 To LoopCount
			wmpCtr.settings.volume = BaseLevel - I * Span
			Thread.Sleep(50)
			Application.DoEvents()
		Next
	End Sub

	' 再生停止
	Public Sub StopS()
		' This only works while data is still set, so Dispose must stop playback before it clears
		' P_SoundData.
		If P_SoundData IsNot Nothing AndAlso
			P_Status = StatusValue.Playing Then
			wmpCtr.controls.stop()
			P_Status = StatusValue.Ready
		End If
	End Sub

	' 再生処理
	Private Sub Play(Flag As PlayFlags)
		' 音源がなければ失敗
		If P_SoundData Is Nothing Then Exit Sub

		' 前回のプレイヤを閉じ、そのテンポラリファイルを消す
		If wmpCtr IsNot Nothing Then wmpCtr.close()
		If File.Exists(TempFile) Then File.Delete(TempFile)

		' テンポラリファイルを生成する
		TempFile = MakeTempFile(P_SoundData)

		' プレイヤコントロールを生成
		wmpCtr = New WindowsMediaPlayer()
		' autoStart is off so playback waits until the mode below is set. Sync and Async set no
		' mode and play with the player's defaults; Sync then waits for the track to end.
		With wmpCtr
			' 自動再生しない
			.settings.autoStart = False

			' 再生するファイルの指定
			.URL = TempFile

			' 再生モードの設定
			Select Case Flag
				Case PlayFlags.Looping
					.settings.setMode("loop", True)
			End Select

			' 再生開始
			.controls.play()

			' 同期再生なら再生が終わるまで待つ
			If Flag = PlayFlags.Sync Then
				Do While .playState = WMPPlayState.wmppsPlaying OrElse .playState = WMPPlayState.wmppsTransitioning
					Thread.Sleep(50)
					Application.DoEvents()
				Loop
			End If
		End With
		' Status stays Playing until StopS or Dispose, including while paused or after the track
		' ends.
		P_Status = StatusValue.Playing
	End Sub

	' テンポラリファイル生成
	Private Function MakeTempFile(Res As Byte()) As String
		Dim TargetFile As String = String.Empty

		' テンポラリファイル作成
		TargetFile = GetTempFileName()
		File.WriteAllBytes(TargetFile, Res)
		Return TargetFile
	End Function

	' テンポラリファイル名の生成
	Private Function GetTempFileName(Optional Length As Integer = 8) As String
		Dim TempPath As String = System.IO.Path.GetTempPath()
		Dim GenerateStr As String = String.Empty
		Do
			' Retries until the name is unused in the temp folder. By default the name has 8
			' characters drawn from 36 symbols.
			GenerateStr = TempPath & "MsAt@" & GetRandomStr(Length) & "." & FileExt
		Loop While File.Exists(GenerateStr)
		Return GenerateStr
	End Function

	' ファイル名用ランダム文字列生成
	Private Function GetRandomStr(Length As Integer) As String
		Dim AllowChars As String = "0123456789abcdefghijklmnopqrstuvwxyz"
		Dim RandomGen As New Random()
		Dim TmpStr As String = String.Empty

		For I As Integer = 1 To Length
			Dim Pos As Integer = RandomGen.Next(AllowChars.Length)
			TmpStr &= AllowChars.Substring(Pos, 1)
		Next
		Return TmpStr
	End Function

	' ------------------------------------------------------------
	' StreamをBytes配列に変換する
	'   [in]    Stream      :変換するStream
	'   [ret]               :Bytes配列
	' ------------------------------------------------------------
	Private Function StreamToBytes(Stream As IO.Stream) As Byte()
		' 初期設定と文字列部読み込み
		Dim RetVal As Byte() = New Byte() {}
		Dim FSize As Integer = CInt(Stream.Length)

		' 読み込み領域の確保とファイル読み込み
		ReDim RetVal(FSize)
		Stream.Read(RetVal, 0, FSize)
		Return RetVal
	End Function
#End Region

End Class
