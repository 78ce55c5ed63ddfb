' Loads object definitions from an XML string resource into a DataTable once, at construction, and
' exposes lookups by row key. Each accessor finds the row by the table's primary key and returns
' Nothing, or 0 for IntVal, when the table or the row is absent.
Imports System.Xml
Imports System.Xml.Serialization

Public Class ObjectData

#Region "内部列挙体定義"
	Friend Enum ObjType
		BackGround = &H1
		Hazard = &H2
		Bullet = &H3
		Weapon = &H4
	End Enum
	Friend Enum StageType
		Ocean = &H1
		Land = &H2
		''' <summary>
		''' Both is 3, the bitwise Or of Ocean (1) and Land (2), so a mask test with either flag is
		''' nonzero.
		''' </summary>
		Both = &H3
	End Enum
	Friend Enum MoveType
		StayStill = 0
		Fly = 1
		DropDown = 2
		DropAndForward = 3
	End Enum
	Friend Enum Stackable
		NotStackable = 0
		Stackable = 1
	End Enum
	Friend Enum Hittable
		NotHittable = 0
		Hittable = 1
	End Enum
	Friend Enum [Boss]
		NotBoss = 0
		IsBoss = 1
	End Enum
	Friend Enum Multipliable
		NotMultipliable = 0
		Multipliable = 1
	End Enum
	Friend Enum Side
		Self = 0
		Enemy = 1
	End Enum
#End Region

#Region "メンバ"
	Private P_Table As DataTable = Nothing

#End Region

#Region "プロパティ"
	Friend ReadOnly Property Table As DataTable
		Get
			Return P_Table
		End Get
	End Property
	Default Friend ReadOnly Property Row(RowID As String) As DataRow
		Get
			' Rows.Find searches the primary key, so the loaded table must define one or Find
			' throws.
			Return If(P_Table Is Nothing, Nothing, P_Table.Rows.Find(RowID))
		End Get
	End Property
	Friend ReadOnly Property Item(Key As String, ColName As String) As Object
		Get
			If P_Table Is Nothing Then Return Nothing
			Dim Row As DataRow = P_Table.Rows.Find(Key)
			' Only a missing row gives Nothing; an unknown column name still throws.
			Return If(Row Is Nothing, Nothing, Row(ColName))
		End Get
	End Property
	Friend ReadOnly Property StrVal(Key As String, ColName As String) As String
		Get
			If P_Table Is Nothing Then Return Nothing
			Dim Row As DataRow = P_Table.Rows.Find(Key)
			Return If(Row Is Nothing, Nothing, Row(ColName).ToString)
		End Get
	End Property
	Friend ReadOnly Property IntVal(Key As String, ColName As String) As Integer
		Get
			If P_Table Is Nothing Then Return 0
			Dim Row As DataRow = P_Table.Rows.Find(Key)
			If Row Is Nothing Then Return 0
			Dim Val As Integer = 0
			' "12" gives 12, while "12.5" or a DBNull cell gives 0, which matches a missing row.
			Return If(Not Integer.TryParse(Row(ColName).ToString, Val), 0, Val)
		End Get
	End Property
#End Region

#Region "コンストラクタ"
	Friend Sub New()
		' 先に初期化
		If P_Table IsNot Nothing Then P_Table = Nothing

		' データ初期化
		InitData()
	End Sub

#End Region

#Region "メソッド"
	Private Sub InitData()
		' テキスト読み込み
		Dim XmlReader As New System.IO.StringReader(My.Resources.ObjData)
		' Columns and keys come from the schema carried in the resource text.
		Dim XmlSerializer As New XmlSerializer(GetType(DataTable))

		' データセット
		P_Table = CType(XmlSerializer.Deserialize(XmlReader), DataTable)

	End Sub

#End Region

End Class
