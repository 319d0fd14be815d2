Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports Xunit
''' <summary>
''' The display's stand-in for the tests: a socat pseudo-terminal pair, the program's end named by
''' Port, the other read by ChibiMoDisplay.exe, which keeps the screen in Image.
''' </summary>
Public Class DisplayStandIn
	Implements IDisposable
	''' <summary>
	''' A random folder under the temp path holds this fixture's port link, screen image and program
	''' copies. The constructor creates it, and Dispose leaves it in place.
	''' </summary>
	Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
	Public ReadOnly Port As String = Path.Combine(Folder, "pc")
	Public ReadOnly Image As String = Path.Combine(Folder, "lcd.pbm")
	Private ReadOnly m_processes As New List(Of Process)
	Public Sub New()
		Directory.CreateDirectory(Folder)
		Dim lcd As String = Path.Combine(Folder, "lcd")
		' socat joins two raw pseudo-terminals with echo off and links them at Port and lcd, so
		' the program's bytes reach the display unchanged.
		m_processes.Add(start("socat", "pty,raw,echo=0,link=" & Port & " pty,raw,echo=0,link=" & lcd))
		' The display can only open lcd once socat has made the link. waitFor gives up after 15
		' seconds, and its result is not checked here.
		frmCaptureTests.waitFor(Function() File.Exists(lcd))
		m_processes.Add(start("mono", frmCaptureTests.Here & "ChibiMoDisplay.exe " & lcd & " " & Image))
	End Sub
	Public Shared Function start(ByVal program As String, ByVal arguments As String) As Process
		' UseShellExecute False starts the program directly, and the returned Process is kept so
		' it can be killed.
		Return Process.Start(New ProcessStartInfo(program, arguments) With {.UseShellExecute = False})
	End Function
	Public Sub Dispose() Implements IDisposable.Dispose
		m_processes.ForEach(Sub(p) p.Kill())
	End Sub
End Class

''' <summary>
''' The jobs of the program, run under X (Xvfb) with the display's stand-in on the serial port.
''' </summary>
Public Class frmCaptureTests
	Implements IClassFixture(Of DisplayStandIn), IDisposable
	''' <summary>
	''' The path ends with a separator, so file names are appended to it directly.
	''' </summary>
	Public Shared ReadOnly Here As String = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location) & Path.DirectorySeparatorChar
	Private ReadOnly m_display As DisplayStandIn
	Private ReadOnly m_forms As New List(Of Form)
	Public Sub New(ByVal display As DisplayStandIn)
		m_display = display
	End Sub
	Public Sub Dispose() Implements IDisposable.Dispose
		' A window's timer goes on after Close: its frames are sent nowhere, so none reaches the
		' next test's display.
		For Each form As Form In m_forms
			Dim capture As frmCapture = TryCast(form, frmCapture)
			If capture IsNot Nothing Then
				' The fields are reached by reflection. _m_refreshTimer is the name Visual Basic
				' gives the field behind a WithEvents variable m_refreshTimer.
				privateField("m_chibi").SetValue(capture, New ChibiMoStream(Stream.Null))
				CType(privateField("_m_refreshTimer").GetValue(capture), Timers.Timer).Stop()
			End If
			form.Close()
		Next
		' Messages are pumped for 300 ms so the closings and any tick already under way finish
		' before the next test starts.
		Dim settled As DateTime = DateTime.Now.AddMilliseconds(300)
		waitFor(Function() DateTime.Now > settled)
	End Sub

	''' <summary>
	''' Polls every 20 ms and pumps Windows Forms messages, so the forms' timers, events and
	''' painting keep running on the test thread. It returns True once the condition holds, or False
	''' after 15 seconds.
	''' </summary>
	Public Shared Function waitFor(ByVal condition As Func(Of Boolean)) As Boolean
		Dim timeout As DateTime = DateTime.Now.AddSeconds(15)
		Do Until condition()
			If DateTime.Now > timeout Then Return False
			Application.DoEvents()
			Thread.Sleep(20)
		Loop
		Return True
	End Function
	''' <summary>
	''' Only non-public instance fields of frmCapture are found. An unknown name gives Nothing, and
	''' the GetValue or SetValue call on it then fails.
	''' </summary>
	Private Shared Function privateField(ByVal name As String) As FieldInfo
		Return GetType(frmCapture).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
	End Function
	Private Shared Sub xdotool(ByVal arguments As String)
		Dim tool As Process = DisplayStandIn.start("xdotool", arguments)
		' With --sync, xdotool waits for its window, so exiting within the timeout means the
		' window appeared. The failure message names the arguments.
		Assert.True(waitFor(Function() tool.HasExited), "xdotool " & arguments)
	End Sub
	Private Function startForm(ByVal conf As config) As frmCapture
		' The form reads its settings from the test assembly's folder. Passing Nothing leaves
		' whatever file is already there.
		If conf IsNot Nothing Then XmlText.WriteXmlFile(conf, Here & "ChibiMoCapConf.xml")
		Dim form As New frmCapture
		m_forms.Add(form)
		form.Show()
		Return form
	End Function
	Private Function startProgram(ByVal conf As config) As Process
		' Each run gets its own folder with its own copy of the executable, so its settings file
		' is kept apart from the tests' file and from other runs.
		Dim folder As String = Path.Combine(m_display.Folder, Path.GetRandomFileName())
		Directory.CreateDirectory(folder)
		File.Copy(Here & "ChibiMoCompati.exe", Path.Combine(folder, "ChibiMoCompati.exe"))
		If conf IsNot Nothing Then XmlText.WriteXmlFile(conf, Path.Combine(folder, "ChibiMoCapConf.xml"))
		Return DisplayStandIn.start("mono", Path.Combine(folder, "ChibiMoCompati.exe"))
	End Function
	''' <summary>Shows a white 128x64 picture with a dark top-left quarter at location.</summary>
	Private Sub showPicture(ByVal location As Point)
		Dim bmp As New Bitmap(128, 64)
		Using g As Graphics = Graphics.FromImage(bmp)
			g.Clear(Color.White)
			g.FillRectangle(Brushes.Black, 0, 0, 64, 32)
		End Using
		' The window is borderless and TopMost, and its client area equals the bitmap, so exactly
		' 128x64 pixels of picture lie over the capture area at location.
		Dim picture As New Form With {.FormBorderStyle = FormBorderStyle.None, .TopMost = True, .ShowInTaskbar = False,
			.StartPosition = FormStartPosition.Manual, .Location = location, .ClientSize = bmp.Size, .BackgroundImage = bmp}
		m_forms.Add(picture)
		picture.Show()
	End Sub
	Private Shared Function quarter(ByVal right As Boolean, ByVal bottom As Boolean) As Func(Of Integer, Integer, Boolean)
		' quarter(False, False) is the 64x32 top-left corner, which is the dark part showPicture
		' draws.
		Return Function(x, y) (x >= 64) = right AndAlso (y >= 32) = bottom
	End Function
	''' <summary>Waits until the stand-in's screen shows dark exactly where dark(x, y) is true.</summary>
	Private Sub waitScreen(ByVal dark As Func(Of Integer, Integer, Boolean))
		' The expected text holds 8192 digits, row by row, in the same order the display writes
		' them.
		Dim expected As New Text.StringBuilder
		For y As Integer = 0 To 63
			For x As Integer = 0 To 127
				expected.Append(If(dark(x, y), "1", "0"))
			Next
		Next
		Dim shown As String = ""
		Assert.True(waitFor(Function()
								If File.Exists(m_display.Image) Then
									' Substring(10) skips the header "P1", line feed, "128 64",
									' line feed: 2 + 1 + 6 + 1 = 10 characters. Removing the line
									' feeds leaves only pixel digits. shown keeps the last screen
									' read for the failure message.
									shown = String.Concat(File.ReadAllText(m_display.Image).Substring(10).Where(Function(c) c <> vbLf))
								End If
								Return shown = expected.ToString()
							End Function), "screen: " & shown)
	End Sub
	''' <summary>Opens the menu so that its items are drawn, and tells whether item is checked.</summary>
	Private Shared Function shownChecked(ByVal form As frmCapture, ByVal item As ToolStripMenuItem) As Boolean
		' The check is waited for because it is only seen once the menu has been drawn.
		form.ContextMenuStrip1.Show(form, Point.Empty)
		Dim checked As Boolean = waitFor(Function() item.Checked)
		form.ContextMenuStrip1.Close()
		Return checked
	End Function

	<Fact>
	Public Sub FirstStartWritesTheDefaultsShowsItsMessageAndEnds()
		' With no settings file, the program writes the defaults and shows a window named OK. The
		' file is read only after that window is found.
		Dim program As Process = startProgram(Nothing)
		xdotool("search --sync --onlyvisible --name ^OK$")
		' The arguments are the copied executable's path, and its folder is where the defaults are
		' written.
		Dim written As String = File.ReadAllText(Path.Combine(Path.GetDirectoryName(program.StartInfo.Arguments), "ChibiMoCapConf.xml"))
		For Each setting As String In {"<SerialPort>COM1<", "<SerialBaudRate>38400<", "<RefreshInterval>100<",
			"<ChibiRotate>RotateNoneFlipNone<", "<ChibiBitTurn>false<", "<ChibiBleach>128<", "<Multiple>1<"}
			Assert.Contains(setting, written)
		Next
		' Clicking inside the OK window must make the program end within 15 seconds.
		xdotool("search --sync --onlyvisible --name ^OK$ mousemove --window %1 10 10 click 1")
		Assert.True(program.WaitForExit(15000))
	End Sub

	<Fact>
	Public Sub StartReadsTheEditedSettingsOpensThePortClearsTheDisplayAndRuns()
		' The stand-in's screen is darkened first, and no frame comes within the test's minute, so
		' that the program's clearing shows.
		Using port As New FileStream(m_display.Port, FileMode.Open, FileAccess.Write)
			For address As Integer = 0 To 127
				' All 255s make every column of every block dark, so the whole screen shows dark.
				port.Write({CByte(address), 255, 255, 255, 255, 255, 255, 255, 255}, 0, 9)
			Next
		End Using
		waitScreen(Function(x, y) True)
		' A 60-second interval means no frame arrives during the test, and Multiple 1.5 scales the
		' capture area.
		File.WriteAllText(Here & "ChibiMoCapConf.xml", "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf & "<config>" &
			"<SerialPort>" & m_display.Port & "</SerialPort><SerialBaudRate>9600</SerialBaudRate>" &
			"<RefreshInterval>60000</RefreshInterval><ChibiRotate>Rotate180FlipX</ChibiRotate><ChibiBitTurn>false</ChibiBitTurn>" &
			"<ChibiBleach>100</ChibiBleach><Multiple>1.5</Multiple></config>")
		Dim form As frmCapture = startForm(Nothing)
		' 128x64 times 1.5 is 192x96, placed at (5, 5). The window is 10 pixels larger in each
		' direction: 202x106.
		Assert.Equal(New Size(202, 106), form.Size)
		Assert.Equal(New Rectangle(5, 5, 192, 96), form.PictureBox1.Bounds)
		Assert.True(form.NotifyIcon1.Visible)
		Assert.Same(form.ContextMenuStrip, form.NotifyIcon1.ContextMenuStrip)
		Dim serial As IO.Ports.SerialPort = privateField("m_serial").GetValue(form)
		Assert.True(serial.IsOpen)
		Assert.Equal(m_display.Port, serial.PortName)
		Assert.Equal(9600, serial.BaudRate)
		Dim chibi As ChibiMoStream = privateField("m_chibi").GetValue(form)
		Assert.Equal(RotateFlipType.Rotate180FlipX, chibi.Rotate)
		Assert.Equal(100, chibi.Bleach)
		Dim timer As Timers.Timer = privateField("_m_refreshTimer").GetValue(form)
		Assert.True(timer.Enabled)
		Assert.Equal(60000.0, timer.Interval)
		' The display must go fully light, which can only come from the program's clearing.
		waitScreen(Function(x, y) False)
	End Sub

	<Fact>
	Public Sub MirrorsWhatLiesOverTheInnerArea()
		Dim form As frmCapture = startForm(New config With {.SerialPort = m_display.Port})
		' A tick whose serial write fails, here after one block, leaves the next ticks running.
		Dim chibi As ChibiMoStream = privateField("m_chibi").GetValue(form)
		' A MemoryStream over a fixed 9-byte array cannot grow. The first block fills it to
		' position 9, and the next write throws.
		Dim failing As New MemoryStream(New Byte(8) {})
		privateField("m_chibi").SetValue(form, New ChibiMoStream(failing))
		Assert.True(waitFor(Function() failing.Position = 9))
		privateField("m_chibi").SetValue(form, chibi)
		' The picture sits 5 pixels inside the window, exactly over the capture area at scale 1.
		showPicture(form.Location + New Size(5, 5))
		waitScreen(quarter(False, False))
	End Sub

	<Fact>
	Public Sub DraggingMovesTheWindowAndTheCopiedArea()
		Dim form As frmCapture = startForm(New config With {.SerialPort = m_display.Port})
		form.Location = New Point(100, 300)
		showPicture(New Point(305, 355))
		' The window copies itself, Magenta, until it is dragged under the picture.
		waitScreen(Function(x, y) False)
		' The drag moves the pointer by (200, 50), so the window goes from (100, 300) to (300,
		' 350). Its capture area then starts at (305, 355), under the picture.
		xdotool("mousemove 150 330 sleep 0.3 mousedown 1 sleep 0.3 mousemove 250 355 sleep 0.3 mousemove 350 380 sleep 0.3 mouseup 1 sleep 0.3")
		Assert.Equal(New Point(300, 350), form.Location)
		waitScreen(quarter(False, False))
	End Sub

	<Fact>
	Public Sub MenuResizesTheCaptureAreaAndTheWindow()
		Dim form As frmCapture = startForm(New config With {.SerialPort = m_display.Port})
		' 拡大ToolStripMenuItem gives scale 1.5: 192x96 inside a 202x106 window.
		form.拡大ToolStripMenuItem.PerformClick()
		Assert.Equal(New Size(192, 96), form.PictureBox1.Size)
		Assert.Equal(New Size(202, 106), form.Size)
		' 138x74 is 128x64 plus 10, and 74x42 is 64x32 plus 10. A third 縮小ToolStripMenuItem click
		' leaves 74x42, so that size is the smallest. 等倍ToolStripMenuItem returns to 138x74.
		For Each change As (item As ToolStripMenuItem, size As Size) In {
			(form.縮小ToolStripMenuItem, New Size(138, 74)), (form.縮小ToolStripMenuItem, New Size(74, 42)),
			(form.縮小ToolStripMenuItem, New Size(74, 42)), (form.等倍ToolStripMenuItem, New Size(138, 74))}
			change.item.PerformClick()
			Assert.Equal(change.size, form.Size)
		Next
	End Sub

	<Fact>
	Public Sub InvertTogglesTheNextFramesAndItsCheckMark()
		Dim form As frmCapture = startForm(New config With {.SerialPort = m_display.Port})
		showPicture(form.Location + New Size(5, 5))
		waitScreen(quarter(False, False))
		form.白黒反転ToolStripMenuItem.PerformClick()
		' Inverting swaps dark and light at every pixel, so all but the top-left quarter turns
		' dark.
		waitScreen(Function(x, y) Not quarter(False, False)(x, y))
		Assert.True(shownChecked(form, form.白黒反転ToolStripMenuItem))
	End Sub

	<Fact>
	Public Sub RotateSetsTheNextFramesAndChecksTheChoice()
		Dim form As frmCapture = startForm(New config With {.SerialPort = m_display.Port})
		showPicture(form.Location + New Size(5, 5))
		' Each item must move the picture's dark quarter to the corner paired with it, then show
		' as checked. The last item restores the unrotated top-left.
		For Each choice As (item As ToolStripMenuItem, dark As Func(Of Integer, Integer, Boolean)) In {
			(form.度回転ToolStripMenuItem, quarter(True, True)), (form.左右反転ToolStripMenuItem, quarter(True, False)),
			(form.左右反転180度ToolStripMenuItem, quarter(False, True)), (form.回転なしToolStripMenuItem, quarter(False, False))}
			choice.item.PerformClick()
			waitScreen(choice.dark)
			Assert.True(shownChecked(form, choice.item))
		Next
	End Sub

	<Fact>
	Public Sub CloseEndsTheProgram()
		Dim program As Process = startProgram(New config With {.SerialPort = m_display.Port})
		' A right click at (2, 2) opens the menu. Up selects its last item and Return picks it,
		' which must end the program with exit code 0.
		xdotool("search --sync --onlyvisible --name ^frmCapture$ windowfocus --sync %1 mousemove --window %1 2 2 click 3 sleep 0.5 key Up sleep 0.3 key Return")
		Assert.True(program.WaitForExit(15000))
		Assert.Equal(0, program.ExitCode)
	End Sub
End Class
