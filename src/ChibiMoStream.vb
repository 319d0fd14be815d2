' Turns a bitmap into a 128×64 one-bit frame and writes it to a stream as 9-byte packets, one per
' 8×8 tile. GetDataBlock scales the source region starting at offset into 128×64, applies the
' rotate/flip, sets bits for pixels whose channel average is below Bleach, optionally inverts
' them, and packs the bits into 16×8 tiles. WriteDataBlock sends every tile on its first call,
' then only tiles whose bytes differ from the previous frame, and then flushes.
Imports System.IO
Imports System.Drawing
Public Class ChibiMoStream
	Private m_stream As Stream
	''' <summary>
	''' Frame sent last; it is Nothing until the first write, so that write sends all 128 tiles.
	''' </summary>
	Private m_lastBlock As DataBlock
	Public Rotate As RotateFlipType = RotateFlipType.RotateNoneFlipNone
	Public Bleach As Integer = 128
	Public BitTurn As Boolean = False

	Public Sub New(ByVal stream As Stream)
		m_stream = stream
	End Sub
	Private Sub writeBitBlock(ByVal bb As BitBlock)
		m_stream.Write(bb.StreamData, 0, bb.StreamData.Length)
	End Sub
	''' <summary>
	''' Sends an all-zero frame, so after an earlier frame only that frame's non-zero tiles go out.
	''' </summary>
	Public Sub WriteClear()
		WriteDataBlock(New DataBlock)
	End Sub
	Public Sub WriteDataBlock(ByVal db As DataBlock)
		For y As Integer = 0 To DataBlock.BlockHeight - 1
			For x As Integer = 0 To DataBlock.BlockWidth - 1
				If IsNothing(m_lastBlock) Then
					writeBitBlock(db.Blocks(x, y))
				Else
					' The eight data bytes of each tile are compared at once as one Int64.
					If BitConverter.ToInt64(db.Blocks(x, y).Data, 0) <> _
						BitConverter.ToInt64(m_lastBlock.Blocks(x, y).Data, 0) Then
						writeBitBlock(db.Blocks(x, y))
					End If
				End If
			Next
		Next
		m_lastBlock = db
		m_stream.Flush()
	End Sub
	Public Sub WriteImage(ByVal bmp As Bitmap, ByVal offset As Point)
		WriteDataBlock(DataBlock.GetDataBlock(bmp, offset, Rotate, Bleach, BitTurn))
	End Sub
	Public Sub WriteImage(ByVal bmp As Bitmap)
		WriteImage(bmp, New Point(0, 0))
	End Sub
	Public Class DataBlock
		Public Const BlockWidth = 16
		Public Const BlockHeight = 8
		Public Blocks(BlockWidth - 1, BlockHeight - 1) As BitBlock
		Public Sub New()
			For y As Integer = 0 To BlockHeight - 1
				For x As Integer = 0 To BlockWidth - 1
					Dim bb As New BitBlock
					' Row-major address, e.g. x=3, y=2 gives 35; the range 0 to 127 fits a Byte.
					bb.Address = x + (y * BlockWidth)
					Blocks(x, y) = bb
				Next
			Next
		End Sub
		Public Shared Function GetDataBlock(ByRef _bmp As Bitmap, ByVal offset As Point, ByVal rotate As RotateFlipType, ByVal brite As Integer, ByVal bitTurn As Boolean) As DataBlock
			Dim bmp As New Bitmap(128, 64)
			Dim g As Graphics = Graphics.FromImage(bmp)
			g.DrawImage(_bmp, New Rectangle(New Point(0, 0), bmp.Size), New Rectangle(offset, _bmp.Size), GraphicsUnit.Pixel)
			g.Dispose()
			' Mono's libgdiplus keeps what Graphics drew in a separate surface, on which RotateFlip loses
			' its flip-only types (RotateNoneFlipX, Rotate180FlipX); a clone holds the drawn pixels.
			Dim drawn As Bitmap = bmp
			bmp = drawn.Clone()
			drawn.Dispose()
			bmp.RotateFlip(rotate)
			Dim db As New DataBlock
			For y As Integer = 0 To BlockHeight - 1
				For x As Integer = 0 To BlockWidth - 1
					Dim ba As New BitArray(64)
					For v As Integer = 0 To BitBlock.BlockBit - 1
						For h As Integer = 0 To BitBlock.BlockBit - 1
							Dim c As Color = bmp.GetPixel((v + (x * BitBlock.BlockBit)), (h + (y * BitBlock.BlockBit)))
							Dim bw As Integer = (CInt(c.R) + c.G + c.B) / 3

							' Through BitArray.CopyTo, bit v*8+h lands in byte v at bit h, so each
							' data byte is one tile column with its top pixel in the low bit.
							ba(v * BitBlock.BlockBit + h) = (bw < brite)
						Next
					Next
					If bitTurn Then
						ba.Not()
					End If
					ba.CopyTo(db.Blocks(x, y).Data, 0)
				Next
			Next
			bmp.Dispose()
			Return db
		End Function
	End Class
	Public Class BitBlock
		Public Const BlockBit = 8
		Public Address As Byte
		Public Data(BlockBit - 1) As Byte
		Public ReadOnly Property StreamData() As Byte()
			Get
				' Nine bytes: the address, then the eight data bytes.
				Dim bin(8) As Byte
				bin(0) = Address
				Data.CopyTo(bin, 1)
				Return bin
			End Get
		End Property
	End Class
End Class
