' Subclasses the image button with an untyped Name and a Boolean State flag; both only store
' values and change nothing shown here.
Imports Silvermoon.OpenGL
Imports Silvermoon
Imports Silvermoon.Controls.Classes
Public Class GButton
	Inherits Silvermoon.Controls.ImageButton

	Private ctlname As String
	Private bstate As Boolean
	Public Property Name()
		Get
			Return ctlname
		End Get
		Set(ByVal value)
			ctlname = value
		End Set
	End Property
	Public Property State() As Boolean
		Get
			Return bstate
		End Get
		Set(ByVal value As Boolean)
			bstate = value
		End Set
	End Property
End Class
