' Draws a gauge needle as a textured picture box that turns about a fixed pivot on the Z axis.
' Setting gaugeval clamps the value, maps it onto the arc between the start and max angles, and
' writes the result to angle. That setter updates the rotate transform and invalidates the control
' so it is redrawn.
Imports Silvermoon.OpenGL
Imports Silvermoon
Imports Silvermoon.Controls.Classes
Public Class Needle
	Inherits Silvermoon.Controls.PictureBox
#Region "Variables"
	Private rotate As New RotateTransform
	Private translate As New TranslateTransform
#End Region
#Region "Constructor"
	Public Sub New(ByVal imgname As String, ByVal StartAngle As Single, ByVal MaxAngle As Single, ByVal loc As drawing.Point)
		Dim bmp As New System.Drawing.Bitmap(New System.IO.MemoryStream(System.IO.File.ReadAllBytes(imgname)))
		Me.Size = bmp.Size
		bmp.Dispose()

		Me.Image = New Texture()
		Me.Image.LoadFromStream(New System.IO.MemoryStream(System.IO.File.ReadAllBytes(imgname)))

		Me.Flags = ControlFlags.Visible

		Me.Location = loc

		Me.Transformations = New Transformation() {translate, rotate}

		Me.Flags = ControlFlags.Visible

		' The pivot sits half the image height in from the right edge and is vertically centred,
		' so a 200 by 40 image turns about (180, 20).
		rotate.RotationPoint = New drawing.Point(Me.Width - (Me.Height / 2), Me.Height / 2)
		rotate.Axis = RotateAxis.Z
		rotate.Angle = StartAngle
		gStartAngle = StartAngle
		gMaxAngle = MaxAngle
		gMaxValue = 100

		' This runs after the angles and maximum are stored, because the setter needs them; a
		' value of 0 leaves the needle at StartAngle.
		gaugeval = 0
	End Sub
#End Region
#Region "POrts"
	Public Property angle()
		Get
			Return rotate.Angle
		End Get
		Set(ByVal value)
			rotate.Angle = value
			Me.Invalidate(InvalidationFlag.TransformationChanged)

		End Set
	End Property

	Dim gValue As Integer

	Public Property gaugeval()
		Get
			Return gValue
		End Get
		Set(ByVal value)
			' Only values above the maximum are clamped; negative values pass through and swing
			' the needle back past the start angle.
			If value > gMaxValue Then
				gValue = gMaxValue
			Else
				gValue = value
			End If
			' Value maps linearly onto the arc: start 0, max 180, value 50 of 100 gives 90 degrees.
			Me.angle = gStartAngle + (((gMaxAngle - gStartAngle) * gValue) / gMaxValue)
		End Set
	End Property
	Dim gMaxValue As Integer
	Public Property gaugemaxval()
		Get
			Return gMaxValue
		End Get
		Set(ByVal value)
			gMaxValue = value
		End Set
	End Property

	Dim gStartAngle, gMaxAngle As Single
#End Region
End Class
