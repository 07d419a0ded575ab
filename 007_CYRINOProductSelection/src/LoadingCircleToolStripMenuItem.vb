Imports System.ComponentModel
Imports System.Windows.Forms.Design

''' <summary>
''' Lets the designer offer this item in every ToolStrip kind, including menus, toolbars and status
''' strips.
''' </summary>
<ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.All)>
Public Class LoadingCircleToolStripMenuItem
	Inherits ToolStripControlHost
	' Call the base constructor passing in a LoadingCircle instance.
	Public Sub New()
		MyBase.New(New LoadingCircle())

	End Sub

	' This property simply typecasts the Control property to the LoadingCircle,
	' giving access to the properties and methods that are unique to it.
	<RefreshProperties(RefreshProperties.All), DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
	Public ReadOnly Property LoadingCircleControl() As LoadingCircle
		Get
			' The constructor always hosts a LoadingCircle, so this cast yields the spinner rather
			' than Nothing.
			Return TryCast(Control, LoadingCircle)
		End Get
	End Property

	Public Overrides Function GetPreferredSize(constrainingSize As System.Drawing.Size) As System.Drawing.Size
		' Sizing follows the spinner's own preferred size, so the strip lays out around it.
		Return Me.LoadingCircleControl.GetPreferredSize(constrainingSize)
	End Function

	Protected Overrides Sub OnSubscribeControlEvents(control As Control)
		MyBase.OnSubscribeControlEvents(control)
	End Sub

	Protected Overrides Sub OnUnsubscribeControlEvents(control As Control)
		MyBase.OnUnsubscribeControlEvents(control)
	End Sub
End Class
