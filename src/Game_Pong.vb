Imports System.Drawing
Imports System.Windows.Forms
Public Class Game_Pong
    ''' <summary>
    ''' Sizes are in pixels of the canvas; the player paddle sits at the left edge and the computer
    ''' paddle at the right.
    ''' </summary>
    Const paddle_w As Integer = 10
    Const paddle_h As Integer = 60
    Const ball_size As Integer = 10
    ''' <summary>Wer zuerst so viele Punkte hat, gewinnt; dann hält das Spiel an.</summary>
    Const winning_score As Integer = 10

    ''' <summary>
    ''' Ball and score are Friend so that a test can place the ball and run one tick without the timer.
    ''' </summary>
    Friend ball_x, ball_y, speed_x, speed_y As Integer
    Friend score_player, score_computer As Integer
    Dim player_y, computer_y As Integer
    ''' <summary>
    ''' These are held-key flags: KeyDown sets them and KeyUp clears them. Each tick moves the
    ''' paddle 6 pixels while a key is held, whatever the key-repeat rate.
    ''' </summary>
    Dim up_down, down_down As Boolean
    ''' <summary>
    ''' This stays True until the first NewGame, so Paint shows the welcome text instead of a
    ''' result.
    ''' </summary>
    Dim startup As Boolean = True
    Dim rnd As New Random
    Dim canvas_size As Size

    Dim font_score As New Font("Segoe UI Light", 20)
    Dim font_title As New Font("SegoeUI", 14, FontStyle.Bold)
    Dim font_subtitle As New Font("SegoeUI", 14)

    Private Sub Game_Pong_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Serve centres everything on canvas_size, so the size must be read before Serve runs.
        canvas_size = PictureBoxGameCanvas.Size
        Serve()
    End Sub

    Private Sub Game_Pong_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        canvas_size = PictureBoxGameCanvas.Size
        PictureBoxGameCanvas.Refresh()
    End Sub

    ''' <summary>
    ''' Ball und Schläger zurück in die Mitte; der Ball fliegt in eine zufällige Richtung los.
    ''' </summary>
    Private Sub Serve()
        ' Integer division centres the ball; for example, a 600 by 400 canvas puts it at 295, 195.
        ball_x = (canvas_size.Width - ball_size) \ 2
        ball_y = (canvas_size.Height - ball_size) \ 2
        ' speed_x is always -4 or 4. Next(-3, 4) excludes 4, so speed_y is -3 to 3, and a serve
        ' can fly flat.
        speed_x = If(rnd.Next(2) = 0, -4, 4)
        speed_y = rnd.Next(-3, 4)
        player_y = (canvas_size.Height - paddle_h) \ 2
        computer_y = player_y
    End Sub

    Private Sub NewGame()
        startup = False
        score_player = 0
        score_computer = 0
        Serve()
        ' The timer's Enabled also means a game is running: KeyUp and MouseDown start a new game
        ' only while it is off.
        GameLoop.Enabled = True
    End Sub

    Private Sub Game_Pong_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Up Then up_down = True
        If e.KeyCode = Keys.Down Then down_down = True
    End Sub

    Private Sub Game_Pong_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.Up Then up_down = False
        If e.KeyCode = Keys.Down Then down_down = False
        If e.KeyCode = Keys.Return AndAlso Not GameLoop.Enabled Then NewGame()
    End Sub

    Private Sub PictureBoxGameCanvas_MouseMove(sender As Object, e As MouseEventArgs) Handles PictureBoxGameCanvas.MouseMove
        ' The pointer becomes the paddle's middle. No clamping happens here; the next tick keeps
        ' the paddle on the canvas.
        player_y = e.Y - paddle_h \ 2
    End Sub

    Private Sub PictureBoxGameCanvas_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureBoxGameCanvas.MouseDown
        If Not GameLoop.Enabled AndAlso e.Button = MouseButtons.Left Then NewGame()
    End Sub

    ''' <summary>
    ''' The further from the paddle's middle the ball hits, the steeper it flies back.
    ''' </summary>
    Private Function Abprall(ByVal paddle_y As Integer) As Integer
        ' This is the offset of the ball's middle from the paddle's middle, divided by 6 with
        ' truncation. For example, a paddle at 100 has its middle at 130, and a ball at 150 has
        ' its middle at 155, giving 25 \ 6 = 4. A hit at the middle returns the ball flat.
        Return (ball_y + ball_size \ 2 - paddle_y - paddle_h \ 2) \ 6
    End Function

    Friend Sub GameLoop_Tick(sender As Object, e As EventArgs) Handles GameLoop.Tick
        If up_down Then player_y -= 6
        If down_down Then player_y += 6
        ' The clamp keeps the paddle between 0 and Height - 60, for keys and mouse alike.
        player_y = Math.Max(0, Math.Min(canvas_size.Height - paddle_h, player_y))
        ' Der Computer folgt dem Ball, aber höchstens 3 Pixel je Schritt, damit er zu schlagen ist.
        computer_y += Math.Max(-3, Math.Min(3, ball_y + ball_size \ 2 - computer_y - paddle_h \ 2))

        ball_x += speed_x
        ball_y += speed_y
        ' Abs forces the direction instead of flipping it, so a ball still outside the edge on the
        ' next tick doesn't turn back again.
        If ball_y < 0 Then speed_y = Math.Abs(speed_y)
        If ball_y > canvas_size.Height - ball_size Then speed_y = -Math.Abs(speed_y)

        Dim ball_rect As New Rectangle(ball_x, ball_y, ball_size, ball_size)
        ' Abs sends the ball away from the paddle even if it overlaps on several ticks. With
        ' ElseIf, only one paddle counts per tick.
        If ball_rect.IntersectsWith(New Rectangle(0, player_y, paddle_w, paddle_h)) Then
            speed_x = Math.Abs(speed_x)
            speed_y = Abprall(player_y)
        ElseIf ball_rect.IntersectsWith(New Rectangle(canvas_size.Width - paddle_w, computer_y, paddle_w, paddle_h)) Then
            speed_x = -Math.Abs(speed_x)
            speed_y = Abprall(computer_y)
        End If

        ' A ball past one side's edge is a point for the other side.
        If ball_x < 0 Then
            ' Scoring is checked after the paddle test, so a ball that reaches x < 0 means the
            ' player missed. Serve also recentres both paddles.
            score_computer += 1
            Serve()
        ElseIf ball_x > canvas_size.Width - ball_size Then
            score_player += 1
            Serve()
        End If
        ' Each tick adds at most one point, so the game stops just as one side reaches 10, and the
        ' scores then always differ.
        If Math.Max(score_player, score_computer) >= winning_score Then GameLoop.Enabled = False
        PictureBoxGameCanvas.Refresh()
    End Sub

    Private Sub PictureBoxGameCanvas_Paint(sender As Object, e As PaintEventArgs) Handles PictureBoxGameCanvas.Paint
        Dim g As Graphics = e.Graphics
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        g.Clear(Color.Black)

        'Schläger, Ball und Spielstand zeichnen
        g.FillRectangle(Brushes.White, 0, player_y, paddle_w, paddle_h)
        g.FillRectangle(Brushes.White, canvas_size.Width - paddle_w, computer_y, paddle_w, paddle_h)
        g.FillEllipse(Brushes.White, ball_x, ball_y, ball_size, ball_size)
        Dim score As String = score_player & " : " & score_computer
        ' The score is centred by its measured width.
        g.DrawString(score, font_score, Brushes.Gray, (canvas_size.Width - g.MeasureString(score, font_score).Width) / 2, 5)

        If Not GameLoop.Enabled Then
            ' Black at alpha 150 darkens the field under the overlay text.
            g.FillRectangle(New SolidBrush(Color.FromArgb(150, 0, 0, 0)), New Rectangle(New Point(0, 0), canvas_size))
            Dim message As String = "Welcome to Pong!"
            ' The game stops only at 10 points with unequal scores, so this comparison names the
            ' side that won.
            If Not startup Then message = If(score_player > score_computer, "You win!", "The computer wins.")
            g.DrawString(message, font_title, Brushes.White, New Point(80, 75))
            g.DrawString("Click to start a new game.", font_subtitle, Brushes.White, New Point(100, 100))
            g.DrawString("Move your paddle with the mouse or with ↑ and ↓.", font_subtitle, Brushes.White, New Point(20, 270))
        End If
    End Sub
End Class
