' Drives a Silvermoon OpenGL form that turns magnetometer and accelerometer readings into gauge
' needles and a clicking sound. The constructor builds the dial, buttons and sliders, loads the
' click WAV into memory and starts a background sound thread. Each screen tick reads both sensors,
' tilt-compensates the magnetic field and sets the needle values, unless capture mode drives them
' from the sliders. The tick turns the main needle value into a click interval in SoundSleep,
' which the sound thread polls every 5 ms. The sound and vibrate button states decide whether each
' click plays audio, vibrates, or both.
#Region "Imports"

Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Silvermoon.Controls
Imports Silvermoon.Core
Imports Silvermoon.OpenGL
Imports Sensors


#End Region
Public Class metalDetector

    ''' <summary>
    ''' Needle sweep angles.
    ''' </summary>
    Public Const STARTANGLE_MAIN As Integer = 30
    Public Const MAXANGLE_MAIN As Integer = 150
    Public Const STARTANGLE_AUX As Integer = 30
    Public Const MAXANGLE_AUX As Integer = 330

    ''' <summary>
    ''' Silvermoon screen bound to this form; OnPaint renders it and its Tick event drives the
    ''' sensor sampling.
    ''' </summary>
    Private scrn As Silvermoon.Core.Screen

    Private compass As New clsCompass
    ''' <summary>
    ''' Running per-axis maximum and minimum of the magnetometer readings. The range only widens
    ''' over time and is what scales each auxiliary needle to 0–100.
    ''' </summary>
    Private compmax As clsCompass.compass_data
    Private compmin As clsCompass.compass_data

    Private ndl_main As Needle
    Private ndl_x As Needle
    Private ndl_y As Needle
    Private ndl_z As Needle

    Private btnSound As GButton
    Private btnVibrate As GButton
    Private btnCapture As GButton

    Private sliderblue As GButton
    Private sliderred As GButton
    ''' <summary>
    ''' Slider values in the range 0–100, set only by the mouse-move handler. Red sets sensitivity
    ''' in normal mode; in capture mode blue sets the main needle and red sets the aux needles.
    ''' </summary>
    Private sliderredval As Byte
    Private sliderblueval As Byte

    Private clsVib As LED
    Private GSensor As IGSensor
    Private GVector As Sensors.GVector
    ''' <summary>
    ''' The whole geiger.wav file as raw bytes, handed to PlaySound with SND_MEMORY so each click
    ''' plays without touching the file system.
    ''' </summary>
    Private soundArr As Byte()

    Private SoundThread As Threading.Thread
    ''' <summary>
    ''' Click interval, counted in 5 ms loop passes of the sound thread, with -1 meaning silent. The
    ''' UI tick writes it and the sound thread reads it.
    ''' </summary>
    Private SoundSleep As Integer
    Private SoundSleepUpd As Boolean
    ''' <summary>
    ''' Handshake with the sound thread: clearing SoundThreadRun asks it to stop, and it clears
    ''' SoundThreadRunning once it has left its loop.
    ''' </summary>
    Private SoundThreadRun As Boolean
    Private SoundThreadRunning As Boolean

#Region " SND FNCTS "
    ''' <summary>
    ''' Platform PlaySound from CoreDLL; with SND_MEMORY the byte array must hold a complete WAV
    ''' image, and SND_ASYNC makes the call return at once.
    ''' </summary>
    Public Declare Function PlaySound Lib "CoreDLL.dll" ( _
       ByVal szSound As Byte(), _
       ByVal hMod As IntPtr, _
       ByVal flags As Integer) As Integer

    ''' <summary> PlaySoundFlags - Enum for playing sounds </summary>
    Enum PlaySoundFlags
        SND_SYNC = &H0
        SND_ASYNC = &H1
        SND_NODEFAULT = &H2
        SND_MEMORY = &H4
        SND_LOOP = &H8
        SND_NOSTOP = &H10
        SND_NOWAIT = &H2000
        SND_ALIAS = &H10000
        SND_ALIAS_ID = &H110000
        SND_FILENAME = &H20000
        SND_RESOURCE = &H40004
    End Enum

    ''' <summary>
    ''' Sequential layout with two fixed 260-character inline strings, so the marshaled size and
    ''' field order are fixed for native calls.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential)> _
    Public Structure SNDFILEINFO
        <MarshalAsAttribute(UnmanagedType.ByValTStr, SizeConst:=260)> _
        Private szPathNameNative As String
        <MarshalAsAttribute(UnmanagedType.ByValTStr, SizeConst:=260)> _
        Private szDisplayNameNative As String
        Dim sstType As SoundType
    End Structure

    ''' <summary>SoundType Enum for storing SoundTypes</summary>
    Enum SoundType
        [On] = 0
        File = 1
        Vibrate = 2
        None = 3
    End Enum

    ''' <summary>SoundEvent Enum for storing SoundEvents</summary>
    Enum SoundEvent
        All = 0
        RingLine1 = 1
        RingLine2 = 2
        KnownCallerLine1 = 3
        RoamingLine1 = 4
        RingVoip = 5
    End Enum
#End Region
    Shared Sub Main()
        Application.Run(metalDetector)
    End Sub


    ''' <summary>
    ''' Directory of the running assembly; every image and the WAV file are loaded from here, so
    ''' they must sit beside the executable.
    ''' </summary>
    Public Shared app_path As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)

    Public Sub New()
        ' Required for Windows Form Designer support
        InitializeComponent()
        Me.Text = "MetalDetector"

        scrn = Silvermoon.Core.Screen.Initialize(Me)
        scrn.Renderer.BackgroundColor = Color.Black
        scrn.Renderer.Perspective = False

        Dim win As New Window


#Region "background"
        Dim vers() As String
        Dim versnr() As String
        Dim asmbl As String
        ' The assembly full name has the form "Name, Version=a.b.c.d, ..."; splitting on commas
        ' and then on "=" leaves the version number in versnr(1).
        asmbl = System.Reflection.Assembly.GetExecutingAssembly().GetName().ToString()
        vers = Split(asmbl, ",")
        versnr = Split(vers(1), "=")

        Dim bg As New PictureBox
        With bg
            .Image = New Texture
            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\background.png")))
            .Flags = Silvermoon.Controls.Classes.ControlFlags.DrawBorder
            .Location = New Point(4, 4)
            .Size = New Size(476, 694)
        End With

        win.Controls.Add(bg)


        Dim hdr As New Silvermoon.Controls.Label
        With hdr
            .Size = New Size(460, 150)
            .Location = New Point(20, 90)
            .Alignment = Silvermoon.OpenGL.Alignment.docenter
            .LineMode = Silvermoon.OpenGL.LineMode.SolidLine
            .Text = "HD2 Metal Detector" & vbNewLine & "v" & versnr(1)
            .TextColor = Color.Yellow
        End With

        win.Controls.Add(hdr)
#End Region

#Region "needles"
        Dim pic As New PictureBox
        With pic
            .Image = New Texture
            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\center_main.png")))
            .Flags = Silvermoon.Controls.Classes.ControlFlags.DrawBorder
            .Location = New Point(205, 230)
            .Size = New Size(78, 79)
        End With
        win.Controls.Add(pic)

        ' The last argument is the needle's pivot point; the centre cap images placed before each
        ' needle sit over these points.
        ndl_main = New Needle(app_path & "\hand_main.png", STARTANGLE_MAIN, MAXANGLE_MAIN, New Point(2, 260))
        win.Controls.Add(ndl_main)


        pic = New PictureBox
        With pic
            .Image = New Texture
            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\center_aux.png")))
            .Flags = Silvermoon.Controls.Classes.ControlFlags.DrawBorder
            .Location = New Point(78, 391)
            .Size = New Size(22, 22)
        End With
        win.Controls.Add(pic)

        ndl_x = New Needle(app_path & "\hand_aux.png", STARTANGLE_AUX, MAXANGLE_AUX, New Point(22, 398))
        win.Controls.Add(ndl_x)

        pic = New PictureBox
        With pic
            .Image = New Texture
            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\center_aux.png")))
            .Flags = Silvermoon.Controls.Classes.ControlFlags.DrawBorder
            .Location = New Point(227, 391)
            .Size = New Size(22, 22)
        End With
        win.Controls.Add(pic)

        ndl_y = New Needle(app_path & "\hand_aux.png", STARTANGLE_AUX, MAXANGLE_AUX, New Point(172, 398))
        win.Controls.Add(ndl_y)

        AddHandler scrn.Tick, AddressOf scrn_tick

        pic = New PictureBox
        With pic
            .Image = New Texture
            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\center_aux.png")))
            .Flags = Silvermoon.Controls.Classes.ControlFlags.DrawBorder
            .Location = New Point(376, 391)
            .Size = New Size(22, 22)
        End With
        win.Controls.Add(pic)

        ndl_z = New Needle(app_path & "\hand_aux.png", STARTANGLE_AUX, MAXANGLE_AUX, New Point(320, 398))
        win.Controls.Add(ndl_z)
#End Region

#Region "buttons"
        btnSound = New GButton
        With btnSound
            .Image = New Texture
            .PressedImage = New Texture
            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\sound_on.png")))
            .PressedImage.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\sound_pressed.png")))
            .Size = New Size(55, 55)
            .Location = New Point(10, 545)
            .Name = "sound"
        End With
        win.Controls.Add(btnSound)
        AddHandler btnSound.PressedChanged, AddressOf ibtn_PressedChanged

        Dim btn As GButton
        btn = New GButton
        With btn
            .Image = New Texture
            .PressedImage = New Texture
            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\reset_off.png")))
            .PressedImage.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\reset_on.png")))
            .Size = New Size(55, 55)
            .Location = New Point(420, 609)
        End With
        win.Controls.Add(btn)

        btn.Name = "reset"
        AddHandler btn.PressedChanged, AddressOf ibtn_PressedChanged

        btnVibrate = New GButton
        With btnVibrate
            .Image = New Texture
            .PressedImage = New Texture
            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\vibrate_on.png")))
            .PressedImage.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\vibrate_pressed.png")))
            .Size = New Size(55, 55)
            .Location = New Point(10, 609)
            .Name = "vibrate"
        End With
        win.Controls.Add(btnVibrate)
        AddHandler btnVibrate.PressedChanged, AddressOf ibtn_PressedChanged

        btnCapture = New GButton
        With btnCapture
            .Image = New Texture
            .PressedImage = New Texture
            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\capture_off.png")))
            .PressedImage.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\capture_pressed.png")))
            .Size = New Size(55, 55)
            .Location = New Point(420, 545)
            .Name = "capture"
        End With
        win.Controls.Add(btnCapture)
        AddHandler btnCapture.PressedChanged, AddressOf ibtn_PressedChanged


#End Region

#Region "sliders"
        sliderblue = New GButton
        With sliderblue
            .Image = New Texture
            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\slider_blue.png")))
            .Size = New Size(55, 45)
            .Location = New Point(78, 553)
            .Name = "slider_blue"
        End With
        win.Controls.Add(sliderblue)

        sliderred = New GButton
        With sliderred
            .Image = New Texture
            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\slider_red.png")))
            .Size = New Size(55, 45)
            .Location = New Point(78, 614)
            .Name = "slider_red"
        End With
        win.Controls.Add(sliderred)


#End Region

#Region "sound"
        ' ReDim with the stream length as upper bound gives Length+1 bytes, so the buffer holds
        ' the whole file plus one trailing zero byte.
        Dim soundfile As New System.IO.StreamReader(app_path & "\geiger.wav")

        ReDim soundArr(soundfile.BaseStream.Length)
        soundfile.BaseStream.Read(soundArr, 0, soundfile.BaseStream.Length)
        soundfile.Close()

        AddHandler scrn.Tick, AddressOf scrn_tick

        GSensor = Sensors.GSensorFactory.CreateGSensor
#End Region

        clsVib = New LED
        ' SoundSleep is set to -1 before the thread starts, so the thread's first pass puts it
        ' into the silent state.
        SoundThreadRun = True
        SoundThread = New Threading.Thread(AddressOf SoundThreadProc)

        SoundSleep = -1

        SoundThread.Start()
        compass.initCompass()
        win.Show()

        ' Both outputs start enabled, matching the "on" images loaded above.
        btnSound.State = True
        btnVibrate.State = True

    End Sub

    ''' <summary>
    ''' Order matters: the sound thread must finish its loop before the compass is shut down. The
    ''' 100 ms polling wait blocks the caller until SoundThreadRunning goes false.
    ''' </summary>
    Public Sub ExitApp()
        SoundThreadRun = False
        Do While SoundThreadRunning
            Threading.Thread.Sleep(100)
        Loop
        compass.shutdownCompass()
    End Sub

    Private Sub btnexit_click(ByVal sender As Object, ByVal e As EventArgs)
        compass.shutdownCompass()
        Close()
    End Sub

    ''' <summary>
    ''' Acts only when IsPressed is true, so a press toggles once and the release is ignored. Toggle
    ''' buttons flip State and reload their image; "reset" closes the form. The sound thread reads
    ''' the sound and vibrate states, and scrn_tick reads the capture state.
    ''' </summary>
    Private Sub ibtn_PressedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim btn As GButton
        btn = sender
        With btn
            If .IsPressed Then
                Select Case .Name
                    Case "sound"
                        .State = Not .State
                        If .State Then
                            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\sound_on.png")))
                        Else
                            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\sound_off.png")))
                        End If
                    Case "reset"
                        Close()
                    Case "vibrate"
                        .State = Not .State
                        If .State Then
                            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\vibrate_on.png")))
                        Else
                            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\vibrate_off.png")))
                        End If
                    Case "capture"
                        .State = Not .State
                        If .State Then
                            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\capture_on.png")))
                        Else
                            .Image.LoadFromStream(New IO.MemoryStream(IO.File.ReadAllBytes(app_path & "\capture_off.png")))
                        End If
                End Select
            End If
        End With
    End Sub

    Private Sub sound_click(ByVal sender As Object, ByVal e As EventArgs)
        MsgBox("clicked")
    End Sub

    Private Sub scrn_tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim ax As Single
        Dim ay As Single
        Dim val As Integer


        If btnCapture.State Then
            ' Capture mode snaps the blue slider into steps of about 16.667, and the +0.1 lets
            ' values just under a step round up. For example, 40 gives Int(2.5)=2, which is 33.3,
            ' and 100 gives Int(6.099)=6, which is 100.0.
            ndl_main.gaugeval = 16.667 * Int(sliderblueval / 16.667 + 0.1)
            ' Aux needles move in steps of 10: a red value of 47 gives 40.
            ndl_x.gaugeval = 10 * Int(sliderredval / 10)
            ndl_y.gaugeval = 10 * Int(sliderredval / 10)
            ndl_z.gaugeval = 10 * Int(sliderredval / 10)
        Else

            compass.updateData()
            GVector = GSensor.GetGVector

            ' The accelerometer component is clamped to ±9.8 so Asin gets an argument within [-1,
            ' 1]. The result is the tilt angle about that axis in radians.
            ax = Math.Asin(IIf(GVector.X < (9.8), IIf(GVector.X > (-9.8), GVector.X, -9.8), 9.8) / (9.8))

            ay = Math.Asin(IIf(GVector.Y < (9.8), IIf(GVector.Y > (-9.8), GVector.Y, -9.8), 9.8) / (9.8))

            Dim Xh As Single
            ' Xh and Yh project the magnetometer vector onto the horizontal plane using the two
            ' tilt angles, so the reading depends less on how the device is held.
            Xh = compass.compassData.x * Math.Cos(ax) + compass.compassData.y * Math.Sin(ay) * Math.Sin(ax) + compass.compassData.z * Math.Cos(ay) * Math.Sin(ax)

            Dim Yh As Double
            Yh = compass.compassData.y * Math.Cos(ay) - compass.compassData.z * Math.Sin(ay)

            If compass.compassData.x > compmax.x Then compmax.x = compass.compassData.x
            If compass.compassData.y > compmax.y Then compmax.y = compass.compassData.y
            If compass.compassData.z > compmax.z Then compmax.z = compass.compassData.z
            If compass.compassData.x < compmin.x Then compmin.x = compass.compassData.x
            If compass.compassData.y < compmin.y Then compmin.y = compass.compassData.y
            If compass.compassData.z < compmin.z Then compmin.z = compass.compassData.z

            ' Scales each axis into its observed range: with min -10, max 70 and a reading of 30,
            ' the needle gets 40/80*100 = 50. A range that rounds to 0 in CShort, as on the first
            ' samples, sets the needle to 0 instead of dividing by zero.
            If CShort(compmax.x - compmin.x) > 0 Then
                ndl_x.gaugeval = CShort(compass.compassData.x - compmin.x) / CShort(compmax.x - compmin.x) * 100
            Else
                ndl_x.gaugeval = 0
            End If

            If CShort(compmax.y - compmin.y) > 0 Then
                ndl_y.gaugeval = CShort(compass.compassData.y - compmin.y) / CShort(compmax.y - compmin.y) * 100
            Else
                ndl_y.gaugeval = 0
            End If

            If CShort(compmax.z - compmin.z) > 0 Then
                ndl_z.gaugeval = CShort(compass.compassData.z - compmin.z) / CShort(compmax.z - compmin.z) * 100
            Else
                ndl_z.gaugeval = 0
            End If

            ' All four quadrant branches give the same result, |Xh| + |Yh|, so val is the sum of
            ' the two horizontal magnitudes.
            If Xh <= 0 And Yh >= 0 Then
                val = Yh - Xh
            ElseIf Xh <= 0 And Yh <= 0 Then
                val = -Xh - Yh
            ElseIf Xh >= 0 And Yh <= 0 Then
                val = Xh - Yh
            ElseIf Xh >= 0 And Yh >= 0 Then
                val = Xh + Yh
            Else
                Stop
            End If

            ' Diagnostic trace: magnetometer values in tenths, accelerometer angles in degrees
            ' (using 9.81), and ax/ay in radians.
            Trace.WriteLine("X=" & FormatTenths(compass.compassData.x) & " Y=" & FormatTenths(compass.compassData.y) & " Z=" & FormatTenths(compass.compassData.z) _
                             & " diff=" & FormatTenths(val) & _
              "   GX=" & FormatOneDecimal((Math.Asin(GVector.X / (9.81))) * 180 / Math.PI) & " GY=" & FormatOneDecimal((Math.Asin(GVector.Y / (9.81))) * 180 / Math.PI) & " GZ=" & FormatOneDecimal((Math.Asin(GVector.Z / (9.81))) * 180 / Math.PI) & _
              "   Xh" & FormatTenths(Xh) & " Yh" & FormatTenths(Yh) & _
              "   angleX=" & FormatOneDecimal(ax) & " angleY=" & FormatOneDecimal(ay))

            ' Subtracts a baseline of 500. The divisor then runs from 11 at red=0 to 1 at red=100,
            ' so a higher red value means higher sensitivity. For example, val 1600 with red 50
            ' gives 1100/6 = 183.
            val = val - 500

            val = val / ((100 - sliderredval) / 10 + 1)

            ' Negative results are clamped so the needle rests at 0 below the baseline.
            If val < 0 Then val = 0
            ndl_main.gaugeval = val

        End If


        If ndl_main.gaugeval > 0 Then
            ' Maps the gauge to a click interval: gauge 1 gives 100 passes (about half a second),
            ' 10 gives 50, and 100 gives 0, which means a click on every 5 ms pass. A zero gauge
            ' silences the thread with -1.
            SoundSleep = 100 - 50 * Math.Log10(ndl_main.gaugeval)
            SoundSleepUpd = True
        Else
            SoundSleep = -1

        End If

    End Sub

    ''' <summary>
    ''' Integer-divides by 10 and keeps the rightmost four characters of a space-padded string. For
    ''' example, 1234 becomes " 123"; values with more than four digits after division lose their
    ''' leading digits.
    ''' </summary>
    Function FormatTenths(ByVal nr)
        FormatTenths = Strings.Right("    " & nr \ 10, 4)
    End Function
    ''' <summary>
    ''' Truncates to one decimal and right-aligns in four characters, so 12.34 becomes "12.3".
    ''' </summary>
    Function FormatOneDecimal(ByVal nr)
        FormatOneDecimal = Strings.Right("    " & Int(nr * 10) / 10, 4)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Rendering is delegated entirely to the Silvermoon screen rather than the base form
        ' painting.
        scrn.Invalidate()
        scrn.Render()
    End Sub

    Private Sub metalDetector_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove

        Dim pos As Integer
        Const SLIDERBLUE_WIDTH As Integer = 55
        Const SLIDERRED_WIDTH As Integer = 55


        ' Blue slider band: x from 50 to 420 and y from 547 to 597. The knob centre is clamped to
        ' 105–384, so the value is 100*(pos-105)/279. For example, pos 244 gives 49.8, stored as
        ' 50 in the Byte.
        If e.X > 50 And e.X < 420 And e.Y > 547 And e.Y < (547 + 50) Then
            pos = e.X
            If pos < 50 + SLIDERBLUE_WIDTH Then pos = 50 + SLIDERBLUE_WIDTH
            If pos > 384 Then pos = 384
            sliderblueval = 100 * (pos - (50 + SLIDERBLUE_WIDTH)) / (384 - (50 + SLIDERBLUE_WIDTH))
            Trace.WriteLine("sliderBLUE=" & sliderblueval)
            ' Centres the knob on the pointer by offsetting half its width, then redraws it.
            sliderblue.Location = New Point(pos - sliderblue.Width / 2, sliderblue.Location.Y)
            sliderblue.Invalidate(Silvermoon.Controls.InvalidationFlag.Draw)
        End If


        ' Red slider band: same horizontal range and formula as blue, with y from 609 to 659.
        If e.X > 50 And e.X < 420 And e.Y > (609) And e.Y < (609 + 50) Then
            pos = e.X
            If pos < (50 + SLIDERRED_WIDTH) Then pos = (50 + SLIDERRED_WIDTH)
            If pos > 384 Then pos = 384
            sliderredval = 100 * (pos - (50 + SLIDERRED_WIDTH)) / (384 - (50 + SLIDERRED_WIDTH))
            Trace.WriteLine("sliderRED=" & sliderredval)
            sliderred.Location = New Point(pos - sliderred.Width / 2, sliderred.Location.Y)
            sliderred.Invalidate(Silvermoon.Controls.InvalidationFlag.Draw)
        End If

    End Sub

    ''' <summary>
    ''' Countdown loop, one pass about every 5 ms. A changed SoundSleep is copied to SoundSleepL. A
    ''' change to -1 stops the countdown at once, while a change from silent starts counting from
    ''' the new value. A change during an active countdown only takes effect at the next reload. At
    ''' 0 it clicks and/or vibrates, depending on the button states, then reloads from SoundSleepL;
    ''' at -1 it idles.
    ''' </summary>
    Private Sub SoundThreadProc()
        SoundThreadRunning = True
        Dim SoundRemain As Integer
        Dim SoundSleepL As Integer
        While SoundThreadRun
            If SoundSleepL <> SoundSleep Then
                SoundSleepL = SoundSleep
                If SoundSleep = -1 Then SoundRemain = SoundSleep
                If SoundRemain = -1 Then SoundRemain = SoundSleep

            End If

            Select Case SoundRemain
                Case 0
                    If btnSound.State Then PlaySound(soundArr, IntPtr.Zero, metalDetector.PlaySoundFlags.SND_ASYNC Or metalDetector.PlaySoundFlags.SND_MEMORY)
                    If btnVibrate.State Then clsVib.Vibrate(20)
                    ' Reloading with N means N decrements plus the click pass, so the click period
                    ' is about (N+1)*5 ms, plus sleep and playback overhead.
                    SoundRemain = SoundSleepL
                Case -1
                Case Else
                    SoundRemain -= 1
            End Select

            Threading.Thread.Sleep(5)
        End While
        ' Signals ExitApp that the loop has ended.
        SoundThreadRunning = False
    End Sub

    Private Sub metalDetector_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Up Then

        End If
        If e.KeyCode = Keys.Down Then

        End If
        If e.KeyCode = Keys.Left Then

        End If
        If e.KeyCode = Keys.Right Then

        End If
        If e.KeyCode = Keys.Enter Then

        End If
    End Sub
End Class
