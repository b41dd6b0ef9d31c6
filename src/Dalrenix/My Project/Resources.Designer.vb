Namespace My.Resources

	''' <summary>
	''' The images of My Project/Resources.resx.
	''' </summary>
	<Global.Microsoft.VisualBasic.HideModuleName()>
	Friend Module Resources

		Private resourceMan As Global.System.Resources.ResourceManager

		Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
			Get
				If resourceMan Is Nothing Then
					resourceMan = New Global.System.Resources.ResourceManager("Dalrenix.Resources", GetType(Resources).Assembly)
				End If
				Return resourceMan
			End Get
		End Property

		Friend ReadOnly Property ClockPlus() As System.Drawing.Bitmap
			Get
				Return CType(ResourceManager.GetObject("ClockPlus"), System.Drawing.Bitmap)
			End Get
		End Property

		Friend ReadOnly Property Data_Down() As System.Drawing.Bitmap
			Get
				Return CType(ResourceManager.GetObject("Data_Down"), System.Drawing.Bitmap)
			End Get
		End Property

		Friend ReadOnly Property Plug() As System.Drawing.Bitmap
			Get
				Return CType(ResourceManager.GetObject("Plug"), System.Drawing.Bitmap)
			End Get
		End Property

	End Module

End Namespace
