Partial Public Class NavA
	Inherits System.Windows.Forms.UserControl

	' Component Overrides Dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	' Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents Timer1 As System.Windows.Forms.Timer
	Friend WithEvents Timer2 As System.Windows.Forms.Timer

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
		Me.Timer1 = New System.Windows.Forms.Timer(components)
		Me.Timer2 = New System.Windows.Forms.Timer(components)
		'
		'Timer1
		'
		Me.Timer1.Enabled = True
		Me.Timer1.Interval = 2000

		'
		'Timer2
		'
		Me.Timer2.Interval = 2000

		'
		'NavA
		'
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Name = "NavA"
		Me.Size = New System.Drawing.Size(448, 312)

	End Sub

End Class
