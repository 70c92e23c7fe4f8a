' Runs a mouse-dodging game on a picture box: coloured balls spawn on the canvas edges and home in
' on the cursor each timer tick, and the game ends when the cursor touches a ball or a block. A
' ball that hits a block is removed and bursts into short-lived particles. Once every ball is
' gone, one more block is added and the next wave has one more ball than the last. The tick
' handler moves everything and calls Refresh, and the paint handler draws the lists that the tick
' and the start routines share.
Imports System.Drawing
Imports System.Windows.Forms
Public Class Game_BallBreaker
    Dim blocks As New List(Of Block)
    Dim balls As New List(Of Ball)

    Dim ball_splitter As New List(Of Ball_Splitter)
    Dim rnd As New Random
    ''' <summary>
    ''' Holds the size of the current wave and is also shown as the score when the game stops.
    ''' </summary>
    Dim ballscount As Integer = 1
    ''' <summary>
    ''' Acts as a divisor on the distance to the cursor, so a larger value makes balls close in more
    ''' slowly.
    ''' </summary>
    Dim slowmo As Integer = 23
    ''' <summary>
    ''' Stays True only until the first StartNew, so that the stopped screen shows the welcome text
    ''' instead of a score.
    ''' </summary>
    Dim startup As Boolean = True

    Dim cursorpos As Point

    Dim font_title As New Font("SegoeUI", 14, FontStyle.Bold)
    Dim font_subtitle As New Font("SegoeUI", 14)

    ''' <summary>
    ''' Cached on load and on every resize because spawn positions and the dimming overlay both read
    ''' it.
    ''' </summary>
    Dim canvas_size As Size

   
    ''' <summary>
    ''' Space restarts the game whether or not it is running, unlike a mouse click, which only
    ''' restarts a stopped game.
    ''' </summary>
    Private Sub Game_BallBreaker_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Space Then
            StartNew()
        End If
    End Sub
    Private Sub Game_BallBreaker_MouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove

    End Sub

    Private Sub NewBlock()
        ' Keeps the block inside a margin, with x from 20 to Width-41, and keeps each colour
        ' channel between 25 and 254.
        blocks.Add(New Block(rnd.Next(canvas_size.Width - 60) + 20, rnd.Next(canvas_size.Height - 60) + 20, Color.FromArgb(255, rnd.Next(230) + 25, rnd.Next(230) + 25, rnd.Next(230) + 25)))
    End Sub

    ''' <summary>
    ''' Replaces all balls with n new ones, each placed on a randomly chosen canvas edge (left, top,
    ''' right or bottom) at a random point along it.
    ''' </summary>
    Private Sub NewBall(ByVal n As Integer)
        balls.Clear()
        For i = 1 To n
            ' Channels range from 30 to 254, so the paint handler can subtract 30 without going
            ' below zero.
            Dim c As Color = Color.FromArgb(255, rnd.Next(225) + 30, rnd.Next(225) + 30, rnd.Next(225) + 30)
            Dim randompos As Integer = rnd.Next(4)
            If randompos = 0 Then
                balls.Add(New Ball(0, rnd.Next(canvas_size.Height), c))
            ElseIf randompos = 1 Then
                balls.Add(New Ball(rnd.Next(canvas_size.Width), 0, c))
            ElseIf randompos = 2 Then
                balls.Add(New Ball(canvas_size.Width, rnd.Next(canvas_size.Height), c))
            ElseIf randompos = 3 Then
                balls.Add(New Ball(rnd.Next(canvas_size.Width), canvas_size.Height, c))
            End If
        Next
    End Sub
    Private Sub Game_BallBreaker_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text &= " Ver. CDint 1.7.0.0 | © Jonas Keller"
        ' Spawn code reads this cached size, so it must be set before any game starts.
        canvas_size = Me.PictureBoxGameCanvas.Size
    End Sub

    Private Sub Game_BallBreaker_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        canvas_size = Me.PictureBoxGameCanvas.Size
        PictureBoxGameCanvas.Refresh()
    End Sub
    ''' <summary>
    ''' Diese Funktion nimmt eine Farbe als Übergabewert entgegen und den Faktor der die Farbe subrahieren soll.
    ''' </summary>
    ''' <param name="start_color">Ausgangsfarbe</param>
    ''' <param name="contrast">Faktor</param>
    Private Function SubtractColor(ByVal start_color As Color, ByVal contrast As Double) As Color
        Dim red As Integer = CInt(start_color.R * contrast)
        Dim green As Integer = CInt(start_color.G * contrast)
        Dim blue As Integer = CInt(start_color.B * contrast)
        If start_color.R < 1 Then
            red = 1
        End If
        If start_color.G < 1 Then
            green = 1
        End If
        If start_color.B < 1 Then
            blue = 1
        End If
        Return Color.FromArgb(red, green, blue)
    End Function
    ''' <summary>
    ''' Returns a nonzero integer from -10 to 9, because Random.Next excludes its upper bound, and
    ''' redraws whenever it gets 0.
    ''' </summary>
    Private Function GenerateRandomRichtungsKoordinate() As Integer
        Do
            Dim x = rnd.Next(-10, 10)
            If x = 0 Then
                Continue Do
            Else
                Return x
            End If
        Loop
    End Function
    ''' <summary>
    ''' Spielende
    ''' </summary>
    Private Sub GameOver()
        GameLoop.Enabled = False 'Spiel anhalten
        PictureBoxGameCanvas.Refresh() 'Spieloberfläche aktualisieren
    End Sub
    ''' <summary>
    ''' Clears blocks and particles and starts again with one block and one ball, so the block list
    ''' is never empty while the timer runs.
    ''' </summary>
    Private Sub StartNew()
        startup = False
        GameLoop.Enabled = True 'Spiel neu starten
        blocks.Clear()
        ball_splitter.Clear()
        NewBlock()
        NewBall(1)
        ballscount = 1
    End Sub
    Private Sub PictureBoxGameCanvas_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureBoxGameCanvas.MouseDown
        If GameLoop.Enabled = False Then
            If e.Button = MouseButtons.Left Then
                StartNew()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rounds a step but never returns 0, so a moving object always moves: 0.3 gives 1, -0.2 gives
    ''' -1, and exactly 0 gives -1.
    ''' </summary>
    Private Function NotNull(ByVal value As Double) As Integer
        Dim retval As Integer
        If (Math.Round(value) = 0) Then
            If (value > 0) Then
                retval = 1
            Else
                retval = -1
            End If
        Else
            retval = CInt(Math.Round(value))
        End If
        Return retval
    End Function
    Private Sub GameLoop_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GameLoop.Tick

        'Anpassen der Mausposition auf den Client
        cursorpos = Me.PointToClient(Control.MousePosition)

        ' Makes the cursor a 1x1 rectangle so it can use the same IntersectsWith tests as the
        ' balls and blocks.
        Dim curs_ptr As Rectangle = New Rectangle(cursorpos.X, cursorpos.Y, 1, 1)

        Dim remove_balls As New List(Of Ball)

        Dim remove_splitter As New List(Of Ball_Splitter)

        For Each spl In ball_splitter
            If True Then
                ' Speed falls off as the particle ages. With richtung_x 8 and steps_max 50, step 0
                ' moves 8*60/100 = 4.8, which rounds to 5, and step 49 moves 8*11/100 = 0.88,
                ' which NotNull lifts to 1.
                spl.x += NotNull(spl.richtung_x * ((spl.steps_max + 10 - spl.step_count) / 100))
                spl.y += NotNull(spl.richtung_y * ((spl.steps_max + 10 - spl.step_count) / 100))
                spl.step_count += 1
                ' Each particle therefore lives for steps_max ticks, which is 40 to 64 as spawned
                ' below.
                If spl.step_count >= spl.steps_max Then
                    remove_splitter.Add(spl)
                End If
            End If
        Next

        ' Removal is deferred because changing a list inside its own For Each throws.
        For Each ap In remove_splitter
            ball_splitter.Remove(ap)
        Next

        'Bewegungspfad des Balles berechnen und bewegen und ggf. mit den Blöcken schneiden
        For Each ball In balls

            Dim x As Double = 0
            Dim y As Double = 0

            x = (cursorpos.X - ball.x) / slowmo
            y = (cursorpos.Y - ball.y) / slowmo

            ' Pushes the rounded step one unit further from zero, so a distance of 100 gives 4.35,
            ' then 4, then 5, and a distance of 0 takes the else branch and gives -1.
            If x > 0 Then
                x = Math.Round(x) + 1
            Else
                x = Math.Round(x) - 1
            End If
            If y > 0 Then
                y = Math.Round(y) + 1
            Else
                y = Math.Round(y) - 1
            End If

            ball.x = CInt(ball.x + x)
            ball.y = CInt(ball.y + y)

            ' The cursor tests sit inside this loop, so they run once per block. GameOver only
            ' stops the timer, so the rest of this tick still finishes.
            For Each blo In blocks

                ' Ball and block sizes must stay in line with the 8 and 15 pixel sizes that the
                ' paint handler uses.
                Dim ball_ptr As Rectangle = New Rectangle(ball.x, ball.y, 8, 8)
                Dim block_ptr As Rectangle = New Rectangle(blo.x, blo.y, 15, 15)

                If block_ptr.IntersectsWith(curs_ptr) Then
                    GameOver()
                End If

                If ball_ptr.IntersectsWith(curs_ptr) Then
                    GameOver()
                End If

                If ball_ptr.IntersectsWith(block_ptr) Then
                    remove_balls.Add(ball)
                End If
            Next
        Next

        For Each rball In remove_balls
            ' Each removed ball leaves ten particles in a darker copy of its colour, each with its
            ' own random direction and lifetime.
            For i = 1 To 10
                Dim sub_color As Color = SubtractColor(rball.color, 0.6)
                Dim x = GenerateRandomRichtungsKoordinate()
                Dim y = GenerateRandomRichtungsKoordinate()
                ball_splitter.Add(New Ball_Splitter(rball.x, rball.y, sub_color, x, y, rnd.Next(40, 65)))
            Next
            balls.Remove(rball)
        Next

        ' Clearing a wave grows the game, so wave n brings n balls and adds one more block.
        If balls.Count = 0 Then
            NewBlock()
            ballscount += 1
            NewBall(ballscount)
        End If
        'Spieloberfläche aktualisieren
        PictureBoxGameCanvas.Refresh()

    End Sub

    Private Sub PictureBoxGameCanvas_Paint(sender As Object, e As PaintEventArgs) Handles PictureBoxGameCanvas.Paint

        ' Sets the form's double-buffering styles on every paint, before any drawing happens.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)

        Dim g As Graphics = e.Graphics
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
        g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality

        g.Clear(Color.Black)
        g = Nothing

        For Each s In ball_splitter
            Using b As New SolidBrush(s.color)
                e.Graphics.FillEllipse(b, New Rectangle(New Point(s.x, s.y), New Size(3, 3)))
            End Using
        Next

        'Blöcke zeichnen
        For Each blo In blocks
            Using b As New SolidBrush(blo.color)
                e.Graphics.FillRectangle(b, New Rectangle(New Point(blo.x, blo.y), New Size(15, 15)))
            End Using
        Next
        ' Balls are drawn only while the timer runs, and the stopped screen shows the block layout
        ' under the overlay instead.
        If GameLoop.Enabled Then
            'Bälle zeichnen
            For Each ball In balls

                Dim circlePath As Drawing2D.GraphicsPath = New System.Drawing.Drawing2D.GraphicsPath()
                circlePath.AddEllipse(New Rectangle(New Point(ball.x, ball.y), New Size(8, 8)))

                Dim subtract As Short = 30
                ' Fades from the ball colour at the centre to a fully transparent edge, 30 darker
                ' per channel, which gives a glow.
                Dim pthGrBrush As Drawing2D.PathGradientBrush = New System.Drawing.Drawing2D.PathGradientBrush(circlePath)
                pthGrBrush.CenterColor = ball.color

                Dim endColor As Color = Color.FromArgb(0, ball.color.R - subtract, ball.color.G - subtract, ball.color.B - subtract)
                pthGrBrush.SurroundColors = {endColor}

                e.Graphics.FillPath(pthGrBrush, circlePath)
                pthGrBrush.Dispose()
                circlePath.Dispose()
            Next
        Else
            ' An alpha of 150 dims the frozen scene behind the message text.
            e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(150, 0, 0, 0)), New Rectangle(New Point(0, 0), canvas_size))
            Dim message As String = ""
            If startup Then
                message = "Welcome to BallBreaker!"
            Else
                message = ballscount.ToString & " Points!"
            End If
            e.Graphics.DrawString(message, font_title, Brushes.White, New Point(80, 75))
            e.Graphics.DrawString("Click to start a new game.", font_subtitle, Brushes.White, New Point(100, 100))
        End If

    End Sub
End Class
''' <summary>
''' Position and colour of one homing ball, changed in place by the tick handler.
''' </summary>
Public Class Ball
    Public x, y As Integer
    Public color As Color

    Sub New(ByVal _x As Integer, ByVal _y As Integer, ByVal _color As Color)
        Me.x = _x
        Me.y = _y
        Me.color = _color
    End Sub
End Class
''' <summary>
''' Position and colour of one obstacle square, which never moves after it is created.
''' </summary>
Public Class Block
    Public x, y As Integer
    Public color As Color

    Sub New(ByVal _x As Integer, ByVal _y As Integer, ByVal _color As Color)
        Me.x = _x
        Me.y = _y
        Me.color = _color
    End Sub
End Class
''' <summary>
''' One burst particle that moves along its nonzero direction until step_count reaches steps_max.
''' </summary>
Public Class Ball_Splitter
    Public x As Integer
    Public y As Integer
    Public color As Color

    Public richtung_x As Integer
    Public richtung_y As Integer

    Public step_count As Integer = 0
    ''' <summary>
    ''' The constructor always overwrites this default with its steps argument.
    ''' </summary>
    Public steps_max As Integer = 10

    Sub New(ByVal _x As Integer, ByVal _y As Integer, ByVal _color As Color, ByVal _richtung_x As Integer, ByVal _richtung_y As Integer, ByVal steps As Integer)
        Me.x = _x
        Me.y = _y
        Me.color = _color
        Me.richtung_x = _richtung_x
        Me.richtung_y = _richtung_y
        Me.steps_max = steps
    End Sub
End Class
