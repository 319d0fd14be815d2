Imports System.IO
Imports Xunit
Public Class ChibiMoStreamTests
	''' <summary>
	''' The output stream is emptied before each WriteImage, so the bytes returned are only what
	''' that one call wrote. An omitted offset is Point's default, (0, 0).
	''' </summary>
	Private Shared Function sent(ByVal chibi As ChibiMoStream, ByVal output As MemoryStream, ByVal bmp As Bitmap, Optional ByVal offset As Point = Nothing) As Byte()
		output.SetLength(0)
		chibi.WriteImage(bmp, offset)
		Return output.ToArray()
	End Function
	''' <summary>
	''' An all-white bitmap means any set bit in the output comes from a pixel the test darkened.
	''' </summary>
	Private Shared Function white(ByVal width As Integer, ByVal height As Integer) As Bitmap
		Dim bmp As New Bitmap(width, height)
		Using g As Graphics = Graphics.FromImage(bmp)
			g.Clear(Color.White)
		End Using
		Return bmp
	End Function

	<Fact>
	Public Sub FirstFrameSendsEveryBlockThenOnlyChangedOnesByAddressAndBitLayout()
		Dim output As New MemoryStream
		Dim chibi As New ChibiMoStream(output)
		Dim bmp As Bitmap = white(128, 64)
		Dim first As Byte() = sent(chibi, output, bmp)
		' A 128x64 screen is 16 by 8 blocks of 8x8 pixels, which makes 128 blocks of 9 bytes each.
		Assert.Equal(128 * 9, first.Length)
		Assert.Equal(Enumerable.Range(0, 128).Select(Function(i) CByte(i)), Enumerable.Range(0, 128).Select(Function(i) first(i * 9)))
		' An unchanged picture sends no blocks at all.
		Assert.Empty(sent(chibi, output, bmp))
		' Pixel (19, 10) lies in block x=2, y=1: address 18, column 3, row 2.
		bmp.SetPixel(19, 10, Color.Black)
		' Address 18 comes first. Column 3 is data byte 1 + 3. Row 2 is bit 2, which gives the
		' value 4.
		Assert.Equal(New Byte() {18, 0, 0, 0, 4, 0, 0, 0, 0}, sent(chibi, output, bmp))
	End Sub

	<Fact>
	Public Sub DarkerThanBleachSetsTheBitAndBitTurnInvertsIt()
		Dim output As New MemoryStream
		Dim chibi As New ChibiMoStream(output) With {.Bleach = 128}
		Dim bmp As Bitmap = white(128, 64)
		' A value of 127 is darker than Bleach 128, so it is dark. A value of 128 is not darker,
		' so it stays light. Block 0's column 0 is therefore 1 (bit 0 only).
		bmp.SetPixel(0, 0, Color.FromArgb(127, 127, 127))
		bmp.SetPixel(0, 1, Color.FromArgb(128, 128, 128))
		Assert.Equal(CByte(1), sent(chibi, output, bmp)(1))
		' A new stream has no earlier frame, so block 0 is sent again. With BitTurn, 00000001
		' becomes 11111110, which is 254.
		chibi = New ChibiMoStream(output) With {.Bleach = 128, .BitTurn = True}
		Assert.Equal(CByte(254), sent(chibi, output, bmp)(1))
	End Sub

	<Fact>
	Public Sub LargerAreaIsScaledInto128x64()
		Dim output As New MemoryStream
		Dim chibi As New ChibiMoStream(output)
		Dim bmp As Bitmap = white(256, 128)
		Using g As Graphics = Graphics.FromImage(bmp)
			g.FillRectangle(Brushes.Black, 0, 0, 128, 64)
		End Using
		' The 256x128 source is halved in each direction, so its dark 128x64 corner becomes 64x32
		' pixels.
		Dim blocks As Byte() = sent(chibi, output, bmp)
		' Blocks 0-7 of rows 0-3 (the top-left quarter) are dark, the rest light.
		For address As Integer = 0 To 127
			Dim dark As Boolean = address Mod 16 < 8 AndAlso address \ 16 < 4
			' Byte 4 is column 3 of the block. All 8 rows are dark there, which gives 255.
			Assert.Equal(If(dark, 255, 0), CInt(blocks(address * 9 + 4)))
		Next
	End Sub

	<Fact>
	Public Sub OffsetMovesTheSourceArea()
		Dim output As New MemoryStream
		Dim chibi As New ChibiMoStream(output)
		Dim bmp As Bitmap = white(128, 64)
		bmp.SetPixel(64, 32, Color.Black)
		' With offset (64, 32), source pixel (64, 32) lands on screen pixel (0, 0): block 0,
		' column 0, bit 0.
		Dim blocks As Byte() = sent(chibi, output, bmp, New Point(64, 32))
		Assert.Equal(New Byte() {0, 1, 0, 0, 0, 0, 0, 0, 0}, blocks.Take(9))
	End Sub
End Class
