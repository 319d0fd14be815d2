' Copies a screen rectangle at the form's position and sends it repeatedly through a ChibiMoStream
' over a serial port. On Load it reads the XML config, or writes a default one and quits. It then
' sizes the form, opens the port, clears the stream and starts a timer. Each Elapsed tick copies
' the screen area to a bitmap and passes it to WriteImage. Menu handlers only change the shared
' m_conf object; the tick copies its rotation and inversion settings onto the stream before every
' frame.
Imports System.IO
Imports System.Timers
Public Class frmCapture
    ''' <summary>
    ''' Margin between the form edge and PictureBox1, used both to place the box and to offset the
    ''' screen point that is captured.
    ''' </summary>
    Private Const FRAME_POINT As Integer = 5
    Private WithEvents m_refreshTimer As Timers.Timer
    Private m_chibi As ChibiMoStream
    Private m_serial As System.IO.Ports.SerialPort
    Private Const BASE_WIDTH As Integer = 128
    Private Const BASE_HEIGHT As Integer = 64
    Private m_conf As config
    Private Sub frmCapture_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim capConfig As New config
        Dim configXmlPath As String = My.Application.Info.DirectoryPath
        ' Makes sure a separator sits between the application directory and the file name.
        If Not configXmlPath.EndsWith(IO.Path.DirectorySeparatorChar) Then
            configXmlPath &= IO.Path.DirectorySeparatorChar
        End If
        configXmlPath &= "ChibiMoCapConf.xml"
        ' When the file is missing, a default config is written and the user is told to set the
        ' serial port and baud rate and restart. End stops the application, so nothing below runs
        ' on that path.
        If My.Computer.FileSystem.FileExists(configXmlPath) Then
            capConfig = XmlText.ReadXmlFile(GetType(config), configXmlPath)
        Else
            XmlText.WriteXmlFile(capConfig, configXmlPath)
            MessageBox.Show("設定ファイルを出力しました。" & vbCrLf & _
                            "シリアルポートとボーレートの設定を行った後、もう一度起動してください")
            End
        End If
        ' m_conf must be set before setMultiple, which reads Multiple from it.
        m_conf = capConfig
        setMultiple()
        Me.NotifyIcon1.Icon = Me.Icon
        Me.NotifyIcon1.Visible = True

        'シリアルの準備
        m_serial = New System.IO.Ports.SerialPort
        m_serial.PortName = capConfig.SerialPort
        m_serial.BaudRate = capConfig.SerialBaudRate
        m_serial.Open()

        'ちび電設定
        m_chibi = New ChibiMoStream(m_serial.BaseStream)
        m_chibi.Rotate = capConfig.ChibiRotate
        m_chibi.BitTurn = capConfig.ChibiBitTurn
        m_chibi.Bleach = capConfig.ChibiBleach

        ' Clears the output once before the first frame is sent.
        m_chibi.WriteClear()

        'リフレッシュタイマ準備
        m_refreshTimer = New Timers.Timer()
        ' System.Timers.Timer takes its Interval in milliseconds.
        m_refreshTimer.Interval = capConfig.RefreshInterval
        m_refreshTimer.Start()

    End Sub
    Private Sub setMultiple()
        ' The sizes scale from the 128x64 base. For example, Multiple 1.5 gives a 192x96 box and a
        ' 202x106 form with a 5-pixel margin on each side.
        PictureBox1.Width = BASE_WIDTH * m_conf.Multiple
        PictureBox1.Height = BASE_HEIGHT * m_conf.Multiple
        PictureBox1.Location = New Point(FRAME_POINT, FRAME_POINT)
        Me.Width = PictureBox1.Width + (FRAME_POINT * 2)
        Me.Height = PictureBox1.Height + (FRAME_POINT * 2)
    End Sub
    ''' <summary>
    ''' No SynchronizingObject is set, so this handler runs on a thread-pool thread rather than the
    ''' form's thread.
    ''' </summary>
    Private Sub m_refreshTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_refreshTimer.Elapsed
        ' Stopped while a frame is captured and sent, so a slow serial write cannot overlap the
        ' next Elapsed; it is restarted at the end, also when the copy or the write fails.
        m_refreshTimer.Stop()
        Dim size As New Size
        Dim asPoint As New Point
        Dim targetGraphics As Graphics
        size.Width = PictureBox1.Width
        size.Height = PictureBox1.Height
        ' The source corner is the form's top-left corner plus the margin, so the captured area
        ' has the same size as PictureBox1.
        asPoint.X = Me.Left + FRAME_POINT
        asPoint.Y = Me.Top + FRAME_POINT

        Dim img As Image = New Bitmap(size.Width, size.Height)
        targetGraphics = Graphics.FromImage(img)
        Try
            ' The settings are copied on every tick, so menu changes to m_conf reach the stream on
            ' the next frame.
            m_chibi.Rotate = m_conf.ChibiRotate
            m_chibi.BitTurn = m_conf.ChibiBitTurn
            m_chibi.Bleach = m_conf.ChibiBleach

            targetGraphics.CopyFromScreen(asPoint, New Point(0, 0), size)
            m_chibi.WriteImage(img)
        Finally
            img.Dispose()
            targetGraphics.Dispose()
            m_refreshTimer.Start()
        End Try
    End Sub
    'ウィンドウ移動
    Private mousePoint As Point
    ''' <summary>
    ''' Remembers where inside the control the left button went down; MouseMove uses it as the grab
    ''' offset.
    ''' </summary>
    Private Sub frmCapture_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, PictureBox1.MouseDown
        If (e.Button And System.Windows.Forms.MouseButtons.Left) = System.Windows.Forms.MouseButtons.Left Then
            mousePoint = New Point(e.X, e.Y)
        End If
    End Sub
    Private Sub frmCapture_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, PictureBox1.MouseMove
        If (e.Button And System.Windows.Forms.MouseButtons.Left) = System.Windows.Forms.MouseButtons.Left Then
            ' Shifts the form by how far the pointer moved from the grab point. For example,
            ' grabbed at (10,10) and now at (15,12), the form moves 5 right and 2 down.
            Me.Location = New Point(Me.Location.X + e.X - mousePoint.X, Me.Location.Y + e.Y - mousePoint.Y)
        End If
    End Sub

    Private Sub 閉じるToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 閉じるToolStripMenuItem.Click
        ' The tray icon is hidden before End so it does not stay in the notification area after
        ' the process exits.
        Me.NotifyIcon1.Visible = False
        End
    End Sub

    Private Sub 等倍ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 等倍ToolStripMenuItem.Click
        m_conf.Multiple = 1
        setMultiple()
    End Sub

    Private Sub 縮小ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 縮小ToolStripMenuItem.Click
        ' The lower bound is 0.5: a value of 1.0 drops to 0.5, and at 0.5 the condition fails so
        ' nothing changes.
        If m_conf.Multiple > 0.5 Then
            m_conf.Multiple = (m_conf.Multiple - 0.5)
            setMultiple()
        End If
    End Sub

    Private Sub 拡大ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 拡大ToolStripMenuItem.Click
        ' There is no upper bound, so each click grows the window by another 64x32 pixels.
        m_conf.Multiple = (m_conf.Multiple + 0.5)
        setMultiple()
    End Sub

    Private Sub 白黒反転ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 白黒反転ToolStripMenuItem.Click
        ' Only the config flag is toggled; the next timer tick applies it to the stream.
        m_conf.ChibiBitTurn = Not m_conf.ChibiBitTurn

    End Sub

    ''' <summary>
    ''' The check mark is refreshed from m_conf each time the item paints, so it follows changes
    ''' made elsewhere.
    ''' </summary>
    Private Sub 白黒反転ToolStripMenuItem_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles 白黒反転ToolStripMenuItem.Paint
        白黒反転ToolStripMenuItem.Checked = m_conf.ChibiBitTurn
    End Sub
    Private Sub 回転なしToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 回転なしToolStripMenuItem.Click
        m_conf.ChibiRotate = RotateFlipType.RotateNoneFlipNone
    End Sub

    Private Sub 度回転ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 度回転ToolStripMenuItem.Click
        m_conf.ChibiRotate = RotateFlipType.Rotate180FlipNone

    End Sub

    Private Sub 左右反転ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 左右反転ToolStripMenuItem.Click
        m_conf.ChibiRotate = RotateFlipType.RotateNoneFlipX

    End Sub

    Private Sub 左右反転180度ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 左右反転180度ToolStripMenuItem.Click
        m_conf.ChibiRotate = RotateFlipType.Rotate180FlipX

    End Sub

    ''' <summary>
    ''' All four items are cleared, then the one matching the current value is checked. Any other
    ''' RotateFlipType value leaves none of them checked.
    ''' </summary>
    Private Sub 回転ToolStripMenuItem_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles 回転ToolStripMenuItem.Paint
        回転なしToolStripMenuItem.Checked = False
        度回転ToolStripMenuItem.Checked = False
        左右反転ToolStripMenuItem.Checked = False
        左右反転180度ToolStripMenuItem.Checked = False
        Select Case m_conf.ChibiRotate
            Case RotateFlipType.RotateNoneFlipNone
                回転なしToolStripMenuItem.Checked = True
            Case RotateFlipType.Rotate180FlipNone
                度回転ToolStripMenuItem.Checked = True
            Case RotateFlipType.RotateNoneFlipX
                左右反転ToolStripMenuItem.Checked = True
            Case RotateFlipType.Rotate180FlipX
                左右反転180度ToolStripMenuItem.Checked = True
        End Select
    End Sub
End Class
