' Runs a steering snake game on a form. A timer tick moves the head, appends each new head
' position to a list, checks for apple, self and wall collisions, then repaints a picture box. The
' paint handler draws the worm, the apple, the score and, whenever the timer is off, a title
' overlay. The key handlers only set turn flags or start, pause and resume the timer, so all
' movement happens in the tick. Together, gameover and the timer's Enabled flag decide which
' overlay text appears, and canvas_size bounds apple placement and the wall check.
Imports System.Drawing
Imports System.Windows.Forms
Public Class Game_MrWormLite
    ''' <summary>
    ''' Holds the head positions in order from oldest to newest; the tick trims it from the front to
    ''' keep only the last length entries.
    ''' </summary>
    Dim wormlist As New List(Of Vector2)
    Dim PlayerPos As New Vector2(100, 100)
    ''' <summary>
    ''' This starts off the canvas, so no apple is visible or reachable until NewGame places one.
    ''' </summary>
    Dim applepos As New Vector2(-10, -10)
    ''' <summary>
    ''' The turn angle is kept in the range -45 to 45 and wraps at either end; the tick feeds it
    ''' into Sin and Cos to get the heading.
    ''' </summary>
    Dim drehwinkel As Double = 0
    Dim a_down As Boolean = False
    Dim d_down As Boolean = False
    Dim score As Integer = 0
    Dim length As Integer = 10
    ''' <summary>
    ''' This starts as True, so Space is ignored and the overlay asks for Enter until the first game
    ''' begins.
    ''' </summary>
    Dim gameover As Boolean = True
    Dim font_score As New Font("Segoe UI Light", 20)
    Dim font_footer As New Font("Segoe UI", 11)
    Dim font_title As New Font("Segoe UI", 20, FontStyle.Bold)
    Dim font_subtitle As New Font("Segoe UI", 20)
    Dim subtitle As String = "A simple Snake-Remake"
    Dim rnd As New Random()
    ''' <summary>
    ''' Set on load and on every resize; apple placement, the start position, the wall check and the
    ''' overlay all read it.
    ''' </summary>
    Dim canvas_size As System.Drawing.Size

    ''' <summary>
    ''' Random.Next(n) returns 0 to n-1, so X lands in 10..width-41 and Y in 10..height-51; a canvas
    ''' narrower than 50 or shorter than 60 makes Next throw.
    ''' </summary>
    Private Sub NewApple()
        applepos = New Vector2(rnd.Next(canvas_size.Width - 50) + 10, rnd.Next(canvas_size.Height - 60) + 10)
    End Sub

    Private Sub Game_MrWormLite_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Only flags are set here; if both are held, the tick lets the left turn win.
        If e.KeyCode = Keys.A Or e.KeyCode = Keys.Left Then
            a_down = True
        ElseIf e.KeyCode = Keys.D Or e.KeyCode = Keys.Right Then
            d_down = True
        End If

    End Sub

    Private Sub Game_MrWormLite_KeyUp(sender As Object, e As Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Keys.A Or e.KeyCode = Keys.Left Then
            a_down = False
        ElseIf e.KeyCode = Keys.D Or e.KeyCode = Keys.Right Then
            d_down = False
        ElseIf e.KeyCode = Keys.Return Then
            NewGame()
        ElseIf e.KeyCode = Keys.Space AndAlso Not gameover Then
            ' The paint handler draws the pause overlay whenever the timer is off, so a refresh
            ' shows it at once. Before the first game and after a game over only Enter starts.
            GameLoop.Enabled = Not GameLoop.Enabled
            PictureBoxGameCanvas.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The trail is cleared and the head restarts at the canvas centre with a straight-down heading
    ''' (angle 0 gives Sin 0, Cos 1).
    ''' </summary>
    Private Sub NewGame()
        score = 0
        length = 10
        drehwinkel = 0
        NewApple()
        wormlist.Clear()
        gameover = False
        PlayerPos = New Vector2(canvas_size.Width / 2, canvas_size.Height / 2)
        GameLoop.Enabled = True
    End Sub

    ''' <summary>
    ''' The subtitle set here replaces the in-game pause text, and the overlay shows it because the
    ''' timer is now off.
    ''' </summary>
    Private Sub SetGameOver()
        GameLoop.Enabled = False
        gameover = True
        If (score = 1) Then
            subtitle = "You scored " + score.ToString + " Point"
        Else
            subtitle = "You scored " + score.ToString + " Points"
        End If
        PlaySound()
    End Sub

    Private Sub PlaySound()
        My.Computer.Audio.Play(My.Resources.badumtss, AudioPlayMode.Background)
    End Sub

    ''' <summary>
    ''' Divides each component by the vector's length; a zero vector would give NaN, but Sin and Cos
    ''' are never both zero.
    ''' </summary>
    Public Function Normalize(vect As Vector2) As Vector2
        Return New Vector2(vect.Position_X * (1 / ((vect.Position_X ^ 2 + vect.Position_Y ^ 2) ^ 0.5)), vect.Position_Y * (1 / ((vect.Position_X ^ 2 + vect.Position_Y ^ 2) ^ 0.5)))
    End Function

    Private Sub Game_MrWormLite_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = "MrWormLite Ver. CDint 1.6.0.0 | © Pririlor Qualavan"
        canvas_size = PictureBoxGameCanvas.Size
    End Sub


    ''' <summary>
    ''' Repainting keeps the overlay and the score position in step with the new size even while
    ''' paused.
    ''' </summary>
    Private Sub Game_MrWormLite_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        canvas_size = PictureBoxGameCanvas.Size
        PictureBoxGameCanvas.Refresh()
    End Sub

    Private Sub GameLoop_Tick(sender As Object, e As EventArgs) Handles GameLoop.Tick
        ' Three sub-steps run per tick, so the angle changes by 4.5 and the head moves 6 pixels
        ' each tick, with every intermediate point recorded.
        For i As Integer = 0 To 2
            If a_down Then
                drehwinkel = drehwinkel + 1.5
                ' For example, 43.5 plus 1.5 reaches 45 and jumps to -45, so holding one key
                ' cycles the heading.
                If drehwinkel >= 45 Then
                    drehwinkel = -45
                End If
            ElseIf d_down Then
                drehwinkel = drehwinkel - 1.5
                If drehwinkel <= -45 Then
                    drehwinkel = 45
                End If
            End If

            Dim directional As New Vector2(Math.Sin(0.008726646259971648 * drehwinkel * 8), Math.Cos(0.008726646259971648 * drehwinkel * 8))
            directional = Normalize(directional)
            ' Scaling the unit vector by 2 makes each sub-step exactly 2 pixels long.
            directional.Position_X *= 2
            directional.Position_Y *= 2

            Dim connector As New Vector2(directional.Position_X + PlayerPos.Position_X, directional.Position_Y + PlayerPos.Position_Y)
            PlayerPos.Position_X = connector.Position_X
            PlayerPos.Position_Y = connector.Position_Y
            wormlist.Add(connector)
        Next
        ' For example, after a reset with length 10, the list holds at most 10 points, about three
        ' ticks of trail.
        If wormlist.Count > length Then
            Do Until wormlist.Count = length
                wormlist.RemoveAt(0)
            Loop
        End If

        'Daten intversieren und in rect gebänder einspeisen
        Dim rectPLayer As New Rectangle(PlayerPos.Position_X, PlayerPos.Position_Y, 10, 10)
        Dim rectApple As New Rectangle(applepos.Position_X, applepos.Position_Y, 10, 10)

        'Kollisionsabfrage für Apfel
        If _
            rectPLayer.IntersectsWith(rectApple) Then
            NewApple()
            score += 1
            ' Each apple extends the trail by 20 points, which is the worm's growth.
            length = length + 20
        End If

        Dim i3 As Integer = 0
        ' Entries with fewer than 9 points after them lie next to the head and always overlap it,
        ' so only older segments can end the game.
        For Each win As Vector2 In wormlist
            'überprüfen ob Kopf den Boden überschritten wurde
            If wormlist.Count - i3 >= 9 Then
                'Boden in rect umwandeln
                Dim rectbottom As New Rectangle(win.Position_X, win.Position_Y, 5, 5)
                If rectPLayer.IntersectsWith(rectbottom) Then
                    SetGameOver()
                End If


            End If
            i3 += 1
        Next

        ' The head may go fully past an edge only by its own position; the check uses the top-left
        ' corner, not the 10-pixel box.
        If PlayerPos.Position_X < 0 Or PlayerPos.Position_Y < 0 Or PlayerPos.Position_X > canvas_size.Width Or PlayerPos.Position_Y > canvas_size.Height Then
            SetGameOver()
        End If
        PictureBoxGameCanvas.Refresh()
        ' Prepared after repainting so the next pause overlay shows the current score.
        If Not gameover Then
            If (score = 1) Then
                subtitle = "Only " + score.ToString + " Point and a break again?"
            Else
                subtitle = "Only " + score.ToString + " Points and a break again?"
            End If
        End If
    End Sub

    Private Sub PictureBoxGameCanvas_Paint(sender As Object, e As PaintEventArgs) Handles PictureBoxGameCanvas.Paint
        With e.Graphics
            .SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            .TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
            .InterpolationMode = Drawing2D.InterpolationMode.HighQualityBilinear
            .CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        End With

        Dim graph As Graphics = e.Graphics
        graph.Clear(Color.White)
        For Each win As Vector2 In wormlist
            graph.FillEllipse(Brushes.Black, New Rectangle(win.Position_X, win.Position_Y, 10, 10))
        Next

        graph.FillEllipse(Brushes.Red, New Rectangle(applepos.Position_X, applepos.Position_Y, 10, 10))

        Dim sizee As Size = graph.MeasureString(score.ToString, font_score).ToSize()

        ' The score is right-aligned, with its width measured first and a 7-pixel margin.
        graph.DrawString(score.ToString, font_score, Brushes.Gray, New Point(canvas_size.Width - sizee.Width - 7, 5))

        ' The 180-alpha white veil dims the game underneath for both pause and game over.
        If GameLoop.Enabled = False Then
            Using schleier As New SolidBrush(Color.FromArgb(180, 255, 255, 255))
                e.Graphics.FillRectangle(schleier, New Rectangle(0, 0, canvas_size.Width, canvas_size.Height))
            End Using
            graph.DrawString("MrWorm Lite", font_title, Brushes.Black, New Point(80, 75))
            graph.DrawString(subtitle, font_subtitle, Brushes.Black, New Point(100, 115))

            Dim footer As String = ""
            If gameover Then
                footer = "Press ENTER to start a new game. Use A and D or ↑ and ↓ to control the snake."
            Else
                footer = "Press ENTER to start a new game or SPACE to continue."
            End If
            ' The footer's height is measured so it sits 5 pixels above the bottom edge at any
            ' canvas size.
            Dim footersize As Integer = graph.MeasureString(footer, font_footer).Height
            graph.DrawString(footer, font_footer, Brushes.Black, New Point(10, canvas_size.Height - footersize - 5))
        End If

    End Sub

End Class
