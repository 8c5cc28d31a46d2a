Option Explicit On
Option Strict On

Namespace Controls.MSOlap80.InteropAdomd

	Partial Class FunctionExplorer
		Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTree

		Friend WithEvents SHGroup As GarroTix.Controls.ControlBase.SuperHeader
		Friend WithEvents SHFunction As GarroTix.Controls.ControlBase.SuperHeader

		'-------------------------------------------------------------------------------
		' inherit required by the Windows designer
		' in our case this should not be removed
		'-------------------------------------------------------------------------------
		Private components As System.ComponentModel.IContainer

		'-------------------------------------------------------------------------------
		' overrides dispose to clean up component list 
		'-------------------------------------------------------------------------------
		Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				If (Not components Is Nothing) Then
					components.Dispose()
				End If
			End If

			MyBase.Dispose(disposing)

		End Sub

		'-------------------------------------------------------------------------------
		' NOTE: The following procedure is required by the Windows Form Designer
		' It can be modified using the Windows Form Designer.  
		' Do not modify it using the code editor.
		'-------------------------------------------------------------------------------
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			Me.SHGroup = New GarroTix.Controls.ControlBase.SuperHeader
			Me.SHFunction = New GarroTix.Controls.ControlBase.SuperHeader
			Me.SuspendLayout()
			'
			'TreeViewControl
			'
			Me.TreeViewControl.Location = New System.Drawing.Point(1, 44)
			Me.TreeViewControl.Size = New System.Drawing.Size(214, 243)
			'
			'SHGroup
			'
			Me.SHGroup.BackColor1 = System.Drawing.Color.AliceBlue
			Me.SHGroup.BackColor2 = System.Drawing.Color.LightSteelBlue
			Me.SHGroup.DrawBounds = New System.Drawing.Rectangle(1, 0, &HD6, &H15)
			Me.SHGroup.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
			Me.SHGroup.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.BackwardDiagonal
			Me.SHGroup.Image = Nothing
			Me.SHGroup.ImageList = Nothing
			Me.SHGroup.ImagePositionLeft = True
			Me.SHGroup.Indent = 3
			Me.SHGroup.Tag = Nothing
			Me.SHGroup.Text = "Group (not selected)"
			Me.SHGroup.ToolTip = ""
			'
			'SHFunction
			'
			Me.SHFunction.BackColor1 = System.Drawing.Color.AliceBlue
			Me.SHFunction.BackColor2 = System.Drawing.Color.LightSteelBlue
			Me.SHFunction.DrawBounds = New System.Drawing.Rectangle(1, &H16, &HD6, &H15)
			Me.SHFunction.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Bold)
			Me.SHFunction.GradientMode = GarroTix.Controls.ControlBase.LinearGradientMode.BackwardDiagonal
			Me.SHFunction.Image = Nothing
			Me.SHFunction.ImageList = Nothing
			Me.SHFunction.ImagePositionLeft = True
			Me.SHFunction.Indent = 20
			Me.SHFunction.Tag = Nothing
			Me.SHFunction.Text = "Function (not selected)"
			Me.SHFunction.ToolTip = ""
			'
			'FunctionExplorer
			'
			Me.Name = "FunctionExplorer"
			Me.SuperHeaders.Add(Me.SHGroup)
			Me.SuperHeaders.Add(Me.SHFunction)
			Me.ResumeLayout(False)

		End Sub

	End Class

End Namespace
