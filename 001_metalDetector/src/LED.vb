Imports System.Runtime.InteropServices
Imports System.Threading
Public Class LED

	Private _ledCount As Integer

	Public Sub New()
		_ledCount = GetLedCount()
	End Sub

	Public Sub SetLedStatus(ByVal status As Status)
		Dim settings As NLED_SETTINGS_INFO = New NLED_SETTINGS_INFO()
		' The enum's position is the value sent to the driver (OFF 0, ON 1, BLINK 2), so members
		' must not be reordered.
		settings.OffOnBlink = CUInt(status)

		Dim i As Integer
		For i = 0 To _ledCount - 1
			settings.LedNum = CUInt(i)
			' Every LED gets the same mode, only LedNum differs.
			NLedSetDevice(NLED_SETTINGS_INFO_ID, settings)
		Next
	End Sub

	Public Sub Vibrate(ByVal millisecondsTimeout As Integer)
		SetLedStatus(Status.ON)
		' Blocks the calling thread for the whole duration.
		Thread.Sleep(millisecondsTimeout)
		SetLedStatus(Status.OFF)
	End Sub

	Private Function GetLedCount() As Integer
		' Stays zero if the query fails, which makes SetLedStatus do nothing.
		Dim numLeds As Integer = 0 'Default Value

		Dim cinfo As NLED_COUNT_INFO = New NLED_COUNT_INFO()
		If NLedGetDeviceInfo(NLED_COUNT_INFO_ID, cinfo) Then
			numLeds = cinfo.cLeds
		End If
		Return numLeds
	End Function

	<DllImport("coredll.dll")> _
	Private Shared Function NLedGetDeviceInfo(ByVal nID As UInteger, ByVal pOutput As NLED_COUNT_INFO) As Boolean
		'Necessary For AutoDetection of Type as C struct will not matter.
	End Function

	<DllImport("coredll.dll")> _
	Private Shared Function NLedSetDevice(ByVal nID As UInteger, ByVal pOutput As NLED_SETTINGS_INFO) As Boolean
		' Necessary to set LED Status.
	End Function

	Public Enum Status
		OFF
		[ON]
		BLINK
	End Enum

	'This one is needed to call C API
	<StructLayout(LayoutKind.Sequential)> _
	Private Class NLED_COUNT_INFO
		Public cLeds As Integer
	End Class

	'This one is needed to call C API
	<StructLayout(LayoutKind.Sequential)> _
	Private Class NLED_SETTINGS_INFO
		''' <summary>
		''' Field order and widths must match the C struct; being a class, it is passed as a
		''' pointer.
		''' </summary>
		Public LedNum As UInteger
		Public OffOnBlink As UInteger
		Public TotalCycleTime As Integer
		Public OnTime As Integer
		Public OffTime As Integer
		Public MetaCycleOn As Integer
		Public MetaCycleOff As Integer
	End Class

	Private Const NLED_COUNT_INFO_ID As Integer = 0
	Private Const NLED_SETTINGS_INFO_ID As Integer = 2

End Class
'C declaration of API call for setting the LED status
' BOOL NLEDSetDevice(int nID, void *pOutput);

'C declaration of API call to get LED count
' BOOL NLEDGetDeviceInfo(int nID, void *pOutput);

'typedef struct NLED_SETTINGS_INFO_TAG {
' int LedNum;
' int OffOnBlink;
' int TotalCycleTime;
' int OnTime;
' int OffTime;
' int MetaCycleOn;
' int MetaCycleOff;
'} NLED_SETTINGS_INFO, *PNLED_SETTINGS_INFO;
'typedef struct NLED_COUNT_INFO_TAG {
' int cLeds;
'} NLED_COUNT_INFO, *PNLED_COUNT_INFO;
