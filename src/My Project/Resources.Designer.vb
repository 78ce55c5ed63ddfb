Namespace My.Resources

	''' <summary>
	''' プロジェクトのリソース (My Project/Resources.resx)
	''' </summary>
	Friend Module Resources

		Private resourceMan As Global.System.Resources.ResourceManager

		Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
			Get
				If resourceMan Is Nothing Then
					resourceMan = New Global.System.Resources.ResourceManager("MissionAttacker.Resources", GetType(Resources).Assembly)
				End If
				Return resourceMan
			End Get
		End Property

		Friend ReadOnly Property ObjData() As String
			Get
				Return ResourceManager.GetString("ObjData")
			End Get
		End Property

		Friend ReadOnly Property ReigasoFont() As Byte()
			Get
				Return CType(ResourceManager.GetObject("ReigasoFont"), Byte())
			End Get
		End Property

	End Module

End Namespace
