' Windows form whose constructor only builds its designer-defined controls.
Imports System

Partial Public Class Form1
	Inherits System.Windows.Forms.Form
	Public Sub New()
		Me.InitializeComponent()
	End Sub
	
End Class
