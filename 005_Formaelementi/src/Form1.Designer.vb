<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
	Inherits System.Windows.Forms.Form
	
	Private components As System.ComponentModel.IContainer
	
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub
	
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		'
		'Form1
		'
		Me.components = New System.ComponentModel.Container()
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Text = "Form1"
	End Sub
	
End Class
