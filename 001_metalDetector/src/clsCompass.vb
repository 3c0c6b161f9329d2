' Drives a sensor device through the coredll device API and keeps its latest reading. initCompass
' must succeed before the other calls do anything. If the first try fails, it registers the sensor
' service library and opens the device again. updateData then fills compassData, and ToString
' formats it. shutdownCompass sends the quit code and releases the handle, and all three methods
' share the hDev handle.
Imports System
Imports System.Runtime.InteropServices

Public Class clsCompass

	Private Const DIO_INIT As Integer = &H3000001
	Private Const DIO_READ As Integer = &H3000003
	Private Const DIO_QUIT As Integer = &H3000002

	''' <summary>
	''' Both -1 and 0 from CreateFile count as a failed open.
	''' </summary>
	Private Const INVALID_HANDLE_VALUE As Long = -1
	Private Const LMEM_FIXED As Integer = &H0
	Private Const LMEM_ZEROINIT As Integer = &H40
	Private Const LPTR As Integer = (LMEM_FIXED Or LMEM_ZEROINIT)

	Private hDev As IntPtr
	Private hService As Integer
	''' <summary>
	''' Holds the last successful reading, and callers read its fields directly after updateData.
	''' </summary>
	Public compassData As compass_data

	''' <summary>
	''' This is the buffer the driver fills on DIO_READ: five Shorts followed by a Long.
	''' </summary>
	Public Structure compass_data
		Public x, y, z, angle, d As Short
		Public dummy As Long
	End Structure

	Public Declare Unicode Function CreateFile Lib "coredll.dll" (ByVal lpFileName As String, ByVal dwDesiredAccess As Int32, ByVal dwShareMode As Int32, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As Int32, ByVal dwFlagsAndAttributes As Int32, ByVal hTemplateFile As IntPtr) As IntPtr
	Public Declare Unicode Function RegisterService Lib "coredll.dll" (ByVal lpszType As String, ByVal dwIndex As Integer, ByVal lpszLib As String, ByVal dwInfo As Integer) As Integer
	Public Declare Unicode Function LocalAlloc Lib "coredll.dll" (ByVal uFlags As Int32, ByVal uBytes As Int32) As IntPtr
	Public Declare Unicode Function LocalFree Lib "coredll.dll" (ByVal hMem As IntPtr) As IntPtr
	Public Declare Function CloseHandle Lib "coredll.dll" (ByVal hObject As IntPtr) As Integer
	Public Declare Function DeviceIoControl Lib "coredll.dll" Alias "DeviceIoControl" (ByVal hDevice As IntPtr, ByVal dwIoControlCode As Integer, ByVal lpInputBuffer As IntPtr, ByVal nInBufferSize As Integer, ByVal lpOutBuffer As IntPtr, ByVal nOutBufferSize As Integer, ByRef lpBytesReturned As Integer, ByVal lpOverlapped As IntPtr) As Integer

	Public Overrides Function ToString() As String
		' Right("0000" & n, 4) pads to four characters and keeps only the rightmost ones. For
		' example, 5 gives "0005", 12345 gives "2345", and x = -30 with y = 40 gives X+Y "0070".
		Return "X: " & Right("0000" & CStr(compassData.x), 4) & " Y: " & Right("0000" & CStr(compassData.y), 4) & " Z: " & Right("0000" & CStr(compassData.z), 4) & " a: " & Right("0000" & CStr(compassData.angle), 4) & " d: " & Right("000" & CStr(compassData.d), 3) & " X+Y: " & Right("0000" & CStr(Math.Abs(compassData.x) + Math.Abs(compassData.y)), 4)
	End Function

	Public Function initCompass()
		' Opens the device with OPEN_EXISTING (3) and FILE_ATTRIBUTE_NORMAL (&H80).
		hDev = CreateFile("SEN0:", 0, 0, IntPtr.Zero, 3, &H80, IntPtr.Zero)
		If hDev.ToInt32 = INVALID_HANDLE_VALUE Or hDev.ToInt32 = 0 Then
			hDev = IntPtr.Zero
			hService = RegisterService("SEN", 0, "HTCSensorService.dll", 1)
			If hService = 0 Then
				Return False
			End If
			hDev = CreateFile("SEN0:", 0, 0, IntPtr.Zero, 3, &H80, IntPtr.Zero)
			If hDev.ToInt32 = INVALID_HANDLE_VALUE Or hDev.ToInt32 = 0 Then
				Return False
			End If
		End If
		' A failed init closes and clears hDev, so updateData and shutdownCompass then treat the
		' device as absent.
		If DeviceIoControl(hDev, DIO_INIT, IntPtr.Zero, 0, IntPtr.Zero, 0, 0, IntPtr.Zero) = 0 Then
			CloseHandle(hDev)
			hDev = IntPtr.Zero
			Return False
		End If
		Return True
	End Function

	Public Sub updateData()
		' Without an open handle, or when the read fails, compassData keeps its previous reading.
		If hDev = 0 Or hDev = IntPtr.Zero Then Exit Sub
		Dim lnReturn As Integer = 0

		Dim pin As GCHandle = New GCHandle
		' Pins a new boxed compass_data so the driver can write into it in place. The boxed value
		' is copied out through Target only when the call reports success.
		pin = GCHandle.Alloc(New compass_data, GCHandleType.Pinned)
		Dim lpBuffer As IntPtr = pin.AddrOfPinnedObject()

		Dim ioResult As Integer = DeviceIoControl(hDev, DIO_READ, Nothing, 0, lpBuffer, 0, lnReturn, IntPtr.Zero)

		If ioResult <> 0 Then compassData = DirectCast(pin.Target, compass_data)

		' The pin is released whatever the read returned.
		If pin.IsAllocated Then
			pin.Free()
		End If
	End Sub

	Public Function shutdownCompass()
		' Without a handle this reports success and sends nothing. The handle is closed either way.
		If Not hDev = IntPtr.Zero Then
			Dim quit As Integer = DeviceIoControl(hDev, DIO_QUIT, IntPtr.Zero, 0, IntPtr.Zero, 0, 0, IntPtr.Zero)
			CloseHandle(hDev)
			hDev = IntPtr.Zero
			' A False result still leaves hDev cleared, so a later initCompass opens the device
			' again.
			If quit = 0 Then
				Return False
			End If
		End If
		Return True
	End Function
End Class
