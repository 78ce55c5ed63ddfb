Imports System.IO

Namespace MissionAttacker

	''' <summary>
	''' ゲーム全体で共有する型・変数・処理
	''' </summary>
	Public Module modCommon

#Region "列挙体"

		''' <summary>
		''' ProgressStat holds one of these, and the tests wait on it to learn which screen the game
		''' has reached, such as WaitingForStart once the form is shown and PlayingStage once a
		''' mission flies.
		''' </summary>
		Public Enum ProgressStatValues
			PlayingOpening
			WaitingForStart
			OptionSelecting
			ShowingHowTo
			StartingStage
			PlayingStage
			ShowingResult
			ShowingEnding
			ShowingEndroll
		End Enum

		' The values are the StageType bits of the object data (Ocean 1, Land 2).
		Public Enum Targets
			BattleShip = &H1
			Base = &H2
		End Enum

		Public Enum Arms
			Torpedo
			Bomb
		End Enum

		''' <summary>
		''' None is 0, the default of any enum, so a new MissionClear array reads None for every
		''' mission until that mission's result is set.
		''' </summary>
		Public Enum Result
			None = 0
			Destroyed
			Cleared
			Failed
		End Enum

		' Level, Up and Down index {"level", "up", "down"}; Up, Down and Fire are key bits.
		Public Enum MoveDirection
			Level = 0
			Up = 1
			Down = 2
			Fire = 4
		End Enum

		' The ObjType, MoveType and Side values of the object data.
		Public Enum ObjType
			Friend_Plane = &H1
			Alert = &H2
			Bullet = &H3
			Enemy_Plane = &H4
		End Enum

		Public Enum MoveType
			Fixed = 0
			Linear = 1
			Up_Down = 2
			Feinting = 3
		End Enum

		Public Enum Side
			Enemy = 1
		End Enum

#End Region

#Region "型"

		Public Class ComboData
			Public Property Key As String
			Public Property Num As Integer
			Public Property Val As String
		End Class

		''' <summary>
		''' One mission's draw; the tests expect Type 1 to pair BattleShip with Torpedo, 2
		''' BattleShip with Bomb and 3 Base with Bomb, and Distance to lie from 90 to 150.
		''' </summary>
		Public Structure Scenario
			Public Type As Integer
			Public Target As Targets
			Public ArmType As Arms
			Public Distance As Integer
		End Structure

		''' <summary>
		''' CurrStage counts from 1 while MissionClear is indexed from 0, so mission 1's result is
		''' MissionClear(0).
		''' </summary>
		Public Structure GameStatistics
			Public CurrStage As Integer
			Public MissionClear() As Result
		End Structure

		''' <summary>
		''' Being a structure, it is copied on each read, but Objects is a reference: a copy shares
		''' the list, so adding to or clearing it through the copy changes the mission's objects,
		''' while setting HasArm or SelfPos on a copy does not.
		''' </summary>
		Public Structure MissionStatistics
			Public HasArm As Boolean
			Public SelfPos As Drawing.Point
			Public AlertStarted As Boolean
			Public AlertEnded As Boolean
			Public Objects As List(Of ObjectStatistics)
		End Structure

		Public Structure ObjectStatistics
			Public Count As Integer
			Public DataKey As String
			Public AbsPos As Drawing.Point
			Public InitPos As Drawing.Point
			Public Angle As Integer
			Public IsActive As Boolean
			Public UtilFlag As Boolean
		End Structure

		Public Structure GameOption
			Public StageCount As Integer
			Public BGM As String
			Public SE As Boolean
		End Structure

#End Region

#Region "変数"

		Public ProgressStat As ProgressStatValues
		Public SelectedOption As GameOption

#End Region

#Region "処理"

		''' <summary>
		''' プログラムと同じ場所のログファイルに1行追記します。
		''' </summary>
		Public Sub WriteLog(Message As String, Kind As String, Where As String)

			' Each call opens the file, appends to it and closes it, creating it if it is missing;
			' a line holds the time, Kind, Where and Message split by tabs, for example Kind "E"
			' with Where "StartMission(#1)".
			File.AppendAllText(Path.Combine(My.Application.Info.DirectoryPath, "MissionAttacker.log"),
				Now.ToString("yyyy/MM/dd HH:mm:ss") & vbTab & Kind & vbTab & Where & vbTab & Message & vbCrLf)

		End Sub

		''' <summary>
		''' リソースの画像を取得します。呼び出しごとに別の画像を返します。
		''' </summary>
		Public Function GetResBitmap(Name As String) As Drawing.Bitmap

			' Copying into a new Bitmap gives each caller its own image, which it may draw on or
			' dispose without touching the resource.
			Return New Drawing.Bitmap(CType(My.Resources.ResourceManager.GetObject(Name), Drawing.Image))

		End Function

		''' <summary>
		''' リソースのファイルデータを取得します。
		''' </summary>
		Public Function GetResFile(Name As String) As Byte()

			' A name that is not among the resources gives Nothing.
			Return CType(My.Resources.ResourceManager.GetObject(Name), Byte())

		End Function

#End Region

	End Module

End Namespace
