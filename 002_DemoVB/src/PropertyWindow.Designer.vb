Partial Public Class PropertyWindow
	Inherits System.Windows.Forms.Form

	Private components As System.ComponentModel.IContainer
	Friend WithEvents propertyGrid As System.Windows.Forms.PropertyGrid

	''' <summary>
	''' Clean up any resources being used.
	''' </summary>
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If

		MyBase.Dispose(disposing)
	End Sub

#Region " Windows Form Designer generated code "

	''' <summary>
	''' Required method for Designer support - do not modify
	''' the contents of this method with the code editor.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.propertyGrid = New System.Windows.Forms.PropertyGrid
		Me.SuspendLayout()
		'
		'propertyGrid
		'
		Me.propertyGrid.Dock = System.Windows.Forms.DockStyle.Fill
		Me.propertyGrid.LineColor = System.Drawing.SystemColors.ScrollBar
		Me.propertyGrid.Location = New System.Drawing.Point(0, 0)
		Me.propertyGrid.Name = "propertyGrid"
		Me.propertyGrid.Size = New System.Drawing.Size(280, 325)
		Me.propertyGrid.TabIndex = 0
		'
		'PropertyWindow
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.ClientSize = New System.Drawing.Size(280, 325)
		Me.Controls.Add(Me.propertyGrid)
		Me.Name = "PropertyWindow"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "Properties"
		Me.ResumeLayout(False)

	End Sub

#End Region

End Class
