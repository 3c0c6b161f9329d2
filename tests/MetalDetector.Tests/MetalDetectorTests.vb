Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit builds a new instance for each test, so every test gets its own temporary compass file and
''' form, and Dispose runs after it. The tests set process-wide environment variables, which is why
''' test parallelization is turned off.
''' </summary>
Public Class MetalDetectorTests
    Implements IDisposable

    ''' <summary>
    ''' Private instance members of the form and the protected mouse handlers of Control are reached
    ''' by reflection with these flags.
    ''' </summary>
    Private Const Members As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly compassFile As String = Path.GetTempFileName()
    Private form As Global.metalDetector.metalDetector

    ' Starts the detector with the compass stand-in reading the given "x y z" lines in turn.
    Private Sub Start(ParamArray readings As String())
        File.WriteAllLines(compassFile, readings)
        ' The form is built after both variables are set, so anything it reads while being
        ' constructed sees this test's values.
        Environment.SetEnvironmentVariable("SEN0_COMPASS_FILE", compassFile)
        ' This clears a tilt left behind by the tilt test so the detector starts level.
        Environment.SetEnvironmentVariable("GSENSOR_VECTOR", Nothing)
        form = New Global.metalDetector.metalDetector()
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The reset test closes the form itself, so Close is only called when the form is still
        ' open.
        If form IsNot Nothing AndAlso Not form.IsDisposed Then form.Close()
        Environment.SetEnvironmentVariable("GSENSOR_VECTOR", Nothing)
        File.Delete(compassFile)
    End Sub

    Private Function Field(name As String) As Object
        ' An unknown name makes GetField return Nothing and GetValue then throws. The Object
        ' result is used late-bound by the tests, as in Field(needle).gaugeval.
        Return GetType(Global.metalDetector.metalDetector).GetField(name, Members).GetValue(form)
    End Function

    Private Sub Tick()
        ' Calling the timer handler directly lets each test advance exactly one compass line per
        ' call, with no timer running.
        GetType(Global.metalDetector.metalDetector).GetMethod("scrn_tick", Members).Invoke(form, {form, EventArgs.Empty})
    End Sub

    Private Sub Mouse(handler As String, x As Integer, y As Integer)
        ' The handlers are protected members of Control, and invoking them on the form dispatches
        ' to the form's overrides.
        GetType(Control).GetMethod(handler, Members).Invoke(form, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
    End Sub

    Private Sub Tap(x As Integer, y As Integer)
        Mouse("OnMouseDown", x, y)
        ' A press can close the form, as the reset button does, so the mouse-up is only sent while
        ' the form is still open.
        If Not form.IsDisposed Then Mouse("OnMouseUp", x, y)
    End Sub

    Private Function Gauge(needle As String) As Integer
        Return Field(needle).gaugeval
    End Function

    <Fact>
    Public Sub Start_PutsUpTheHeaderWithVersionGaugesAndButtons_NeedlesAtRest()
        Start("0 0 0")
        Dim screen As Object = Field("scrn")
        Dim win As Object = screen.GetType().GetField("Window", Members).GetValue(screen)
        Dim controls As Object = win.Controls
        ' Background, header, four dial centres and needles, four buttons, two slider knobs.
        Assert.Equal(16, controls.Count)
        Dim version As String = GetType(Global.metalDetector.metalDetector).Assembly.GetName().Version.ToString()
        Assert.Equal("HD2 Metal Detector" & vbNewLine & "v" & version, controls(1).Text)
        Assert.Same(Field("ndl_main"), controls(3))
        Assert.Equal(30, CInt(Field("ndl_main").angle))
        Assert.Equal(30, CInt(Field("ndl_z").angle))
    End Sub

    <Fact>
    Public Sub Detect_AxisGaugesFollowRangeAndStrongerFieldClicksFaster()
        Start("100 100 100", "300 300 300", "200 200 200", "700 400 0", "1500 1400 600")
        Tick()
        Tick()
        Tick()
        ' 200 within the range 0..300 seen since start.
        Assert.Equal(67, Gauge("ndl_x"))
        ' (200 + 200 - 500) is negative, and the gauge rests at 0.
        Assert.Equal(0, Gauge("ndl_main"))
        ' SoundSleep stays -1 while the main gauge reads 0.
        Assert.Equal(-1, Field("SoundSleep"))
        Tick()
        ' (700 + 400 - 500) / 11 with the red slider at 0.
        Assert.Equal(55, Gauge("ndl_main"))
        ' 100 - 50 * Log10(55) passes of the sound loop between clicks.
        Assert.Equal(13, Field("SoundSleep"))
        Tick()
        ' (1500 + 1400 - 500) / 11 is 218, which is clamped to 100, and 100 - 50 * Log10(100)
        ' gives 0.
        Assert.Equal(100, Gauge("ndl_main"))
        Assert.Equal(0, Field("SoundSleep"))
    End Sub

    <Fact>
    Public Sub Demo_NeedlesFollowSlidersInSteps()
        Start("1500 1400 600")
        ' The capture button starts off, and one tap turns it on.
        Tap(447, 572)
        Assert.True(Field("btnCapture").State)
        Mouse("OnMouseMove", 244, 570)
        Mouse("OnMouseMove", 300, 634)
        Tick()
        ' With capture on, the strong reading no longer drives the main gauge to 100; it shows the
        ' blue slider's 50 instead.
        Assert.Equal(50, Gauge("ndl_main"))
        Assert.Equal(70, Gauge("ndl_x"))
        Assert.Equal(70, Gauge("ndl_z"))
        Tap(447, 572)
        Assert.False(Field("btnCapture").State)
    End Sub

    <Fact>
    Public Sub SoundAndVibrateButtons_ToggleOnEachPress()
        Start("0 0 0")
        ' Both buttons start on, and one tap each turns them off.
        Tap(37, 572)
        Tap(37, 636)
        Assert.False(Field("btnSound").State)
        Assert.False(Field("btnVibrate").State)
        Tap(37, 572)
        Assert.True(Field("btnSound").State)
        Assert.False(Field("btnVibrate").State)
    End Sub

    <Fact>
    Public Sub Sliders_MapTheBandOntoZeroToHundredAndFollowTheFinger()
        Start("0 0 0")
        ' A move at y 570 drives the blue slider and one at y 634 drives the red one, with x 244
        ' giving 50.
        Mouse("OnMouseMove", 244, 570)
        Assert.Equal(CByte(50), Field("sliderblueval"))
        Assert.Equal(216, Field("sliderblue").Location.X)
        Mouse("OnMouseMove", 60, 570)
        Assert.Equal(CByte(0), Field("sliderblueval"))
        Mouse("OnMouseMove", 419, 634)
        Assert.Equal(CByte(100), Field("sliderredval"))
        ' Outside both bands nothing moves.
        Mouse("OnMouseMove", 244, 603)
        Assert.Equal(CByte(0), Field("sliderblueval"))
        Assert.Equal(CByte(100), Field("sliderredval"))
    End Sub

    <Fact>
    Public Sub Reset_ClosesAndStopsTheSoundThread()
        Start("0 0 0")
        ' The thread is taken before the reset, while the form can still be read.
        Dim soundThread As Threading.Thread = Field("SoundThread")
        Tap(447, 636)
        Assert.True(form.IsDisposed)
        Assert.False(soundThread.IsAlive)
    End Sub

    <Fact>
    Public Sub MainGauge_RedSliderRaisesSensitivity()
        Start("700 400 0", "700 400 0")
        Tick()
        ' (700 + 400 - 500) / 11 is 54.5, shown as 55.
        Assert.Equal(55, Gauge("ndl_main"))
        Mouse("OnMouseMove", 419, 634)
        Tick()
        ' The divisor falls to 1 with red at 100, and the gauge stops at its maximum.
        Assert.Equal(100, Gauge("ndl_main"))
    End Sub

    <Fact>
    Public Sub AxisGauges_StayAtZeroUntilTheAxisVaries()
        ' X stays at 0 in both readings. With a range of 0..0 its gauge holds at 0, while Y's 50
        ' fills its range of 0..50 to 100.
        Start("0 0 0", "0 50 0")
        Tick()
        Assert.Equal(0, Gauge("ndl_x"))
        Tick()
        Assert.Equal(0, Gauge("ndl_x"))
        Assert.Equal(100, Gauge("ndl_y"))
        Assert.Equal(0, Gauge("ndl_z"))
    End Sub

    <Fact>
    Public Sub Tilt_TurnsTheVerticalFieldIntoTheHorizontalOne()
        Start("0 0 1000", "0 0 1000")
        Tick()
        ' Lying flat, the horizontal sum is 0 + 0 - 500, which is negative and gives 0.
        Assert.Equal(0, Gauge("ndl_main"))
        ' The variable is set after Start and still takes effect on the next tick.
        Environment.SetEnvironmentVariable("GSENSOR_VECTOR", "9.8 0 0")
        Tick()
        ' Tilted on its side, Xh takes the Z reading: (1000 - 500) / 11.
        Assert.Equal(45, Gauge("ndl_main"))
    End Sub

    <Fact>
    Public Sub Needle_ClampsItsValueAndMapsItOntoTheArcUpToItsMaximum()
        Dim needle As New Global.metalDetector.Needle(Global.metalDetector.metalDetector.app_path & "\hand_aux.png", 30, 330, New Point(0, 0))
        needle.gaugeval = 50
        ' With the default maximum of 100, a value of 50 lies halfway along the 30..330 arc: 30 +
        ' 300 * 0.5 = 180.
        Assert.Equal(180, CInt(needle.angle))
        needle.gaugeval = 150
        Assert.Equal(100, CInt(needle.gaugeval))
        Assert.Equal(330, CInt(needle.angle))
        needle.gaugemaxval = 200
        needle.gaugeval = 100
        ' Once the maximum is raised to 200, a value of 100 is halfway again, at 180.
        Assert.Equal(180, CInt(needle.angle))
    End Sub
End Class
