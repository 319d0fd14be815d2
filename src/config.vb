' Default serial, refresh, scale and rotate/invert/threshold settings, matching the options
' ChibiMoStream exposes.
Imports System.Drawing
Public Class config
	Public SerialPort As String = "COM1"
	Public SerialBaudRate As Integer = 38400
	Public RefreshInterval As Integer = 100
	Public ChibiRotate As RotateFlipType = RotateFlipType.RotateNoneFlipNone
	Public ChibiBitTurn As Boolean = False
	Public ChibiBleach As Integer = 128
	Public Multiple As Single = 1.0F
End Class
