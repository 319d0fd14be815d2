' Stand-in for the 128x64 one-bit LCD display on the serial port. It reads the 9-byte blocks
' that ChibiMoStream writes from the port named first (one end of a socat pseudo-terminal pair):
' an address 0-127 (x = address Mod 16, y = address \ 16, each block 8x8 pixels), then 8 data
' bytes, byte v for column v and bit h, lowest first, for row h, a set bit dark. After each
' block it writes the screen as a plain PBM image to the file named second.
Imports System.IO
Module Display
	Sub Main(ByVal args() As String)
		Dim screen(127, 63) As Boolean
		Dim block(8) As Byte
		Using port As New FileStream(args(0), FileMode.Open, FileAccess.Read)
			Do
				Dim count As Integer = 0
				Do While count < block.Length
					Dim read As Integer = port.Read(block, count, block.Length - count)
					If read = 0 Then Return
					count += read
				Loop
				For v As Integer = 0 To 7
					For h As Integer = 0 To 7
						screen((block(0) Mod 16) * 8 + v, (block(0) \ 16) * 8 + h) = ((block(1 + v) >> h) And 1) = 1
					Next
				Next
				writeImage(screen, args(1))
			Loop
		End Using
	End Sub
	Private Sub writeImage(ByVal screen(,) As Boolean, ByVal path As String)
		' Plain PBM keeps lines within 70 characters, so each row of 128 is written as two lines.
		Dim pbm As New Text.StringBuilder("P1" & vbLf & "128 64" & vbLf)
		For y As Integer = 0 To 63
			For x As Integer = 0 To 127
				pbm.Append(If(screen(x, y), "1", "0"))
				If x Mod 64 = 63 Then pbm.Append(vbLf)
			Next
		Next
		' Written beside and renamed over the image, so a reader never sees half a screen.
		File.WriteAllText(path & ".tmp", pbm.ToString())
		If File.Exists(path) Then
			File.Replace(path & ".tmp", path, Nothing)
		Else
			File.Move(path & ".tmp", path)
		End If
	End Sub
End Module
