' Draws an analog clock as WPF line shapes on PictureBoxAnalogueClock. The time comes either from
' the system clock or from a time pushed in through SetTime. RefreshSizes derives radius and
' centre from the control size, ReCalcZiffernblatt turns those into dial tick segments,
' CalcAndDrawClock turns the time into hand end points, and PaintClock rebuilds the canvas from
' both. That order must hold, because each step reads the fields the previous one wrote.
' TimerClock redraws periodically while no own time is used, and in Spring mode TimerResetSpring
' pulls the second hand back.
Imports System.Windows
Imports System.Windows.Media
Imports System.ComponentModel
Partial Public Class AnalogClock
    Inherits System.Windows.Controls.UserControl

    Public WithEvents TimerResetSpring As New System.Windows.Forms.Timer
    Public WithEvents TimerClock As New System.Windows.Forms.Timer
    Private _ShowSeconds As Boolean = True

    Private _Scale As Boolean = True

    Private _UseOwnTime As Boolean = False
    Private _DrawDigits As Boolean = False

    Private _RenderingMode As ClockMode = ClockMode.Normal

#Region "Allgemeine Membervariablen (Zuweisungs- und Berechnungsrelevant!)"

    ''' <summary>
    ''' Time being displayed; CalcAndDrawClock overwrites it with Date.Now on each call unless own
    ''' time is in use.
    ''' </summary>
    Private t As Date
    Private middlePoint As Point
    ''' <summary>
    ''' End points of the second, minute and hour hands, plus stv_sek for the short tail of the
    ''' second hand opposite its tip; all are absolute canvas coordinates recalculated by
    ''' CalcAndDrawClock.
    ''' </summary>
    Private sv_sek, sv_min, sv_hrs, stv_sek As New Point
    ''' <summary>
    ''' Dial ticks, rebuilt from radius and middlePoint by ReCalcZiffernblatt whenever the size
    ''' changes.
    ''' </summary>
    Private lines As New List(Of Line)
    Private radius As Integer
    Private col_sek As System.Drawing.Color = System.Drawing.Color.Gray
    Private col_min As System.Drawing.Color = System.Drawing.Color.Black
    Private col_hrs As System.Drawing.Color = System.Drawing.Color.Black
    Private col_ziffernblatt As System.Drawing.Color = System.Drawing.Color.Gray
    ''' <summary>
    ''' Hand lengths as fractions of radius; with radius 100 the second hand reaches 85 units from
    ''' the centre and its tail 25.
    ''' </summary>
    Private len_factor_sek As Double = 0.85
    Private len_factor_sek_back As Double = 0.25
    Private len_factor_min As Double = 0.85
    Private len_factor_hrs As Double = 0.7
    Private len_factor_digits As Double = 0.78
    Private width_zeiger_stnd As Double = 1
    Private canvasSize As Size
    ''' <summary>True while the second hand stands too far and TimerResetSpring runs.</summary>
    Private springing As Boolean = False

#End Region

    Public Sub New()

        InitializeComponent()

        ' 30 ms is how long the overshooting second hand in Spring mode stays visible before it is
        ' drawn at its true place.
        TimerResetSpring.Interval = 30
        TimerResetSpring.Enabled = False

        ' Starts at 150 ms; only the RenderingMode setter changes it, so the default Normal mode
        ' keeps redrawing every 150 ms until that setter runs.
        TimerClock.Interval = 150
        TimerClock.Enabled = True

        ' Sizes must come first because ticks and hands are placed from radius and middlePoint;
        ' before the first layout ActualWidth and ActualHeight are 0, so SizeChanged repeats this
        ' sequence with real sizes.
        RefreshSizes()

        ReCalcZiffernblatt()

        CalcAndDrawClock()

    End Sub

    Public Sub New(ByRef owntime As Date)

        InitializeComponent()

        TimerResetSpring.Interval = 30
        TimerResetSpring.Enabled = False

        TimerClock.Interval = 150
        TimerClock.Enabled = True

        RefreshSizes()

        ReCalcZiffernblatt()

        CalcAndDrawClock()

        t = owntime
        ' Setting UseOwnTime already disables TimerClock, so the time stays at owntime until
        ' SetTime is called.
        UseOwnTime = True
        TimerClock.Enabled = False

    End Sub


#Region "Public Properties"

    <Description("Den Sekundenzeiger ein- oder ausblenden")> _
    <Category("Uhr")> _
    Public Property ShowSeconds() As Boolean
        Get
            Return _ShowSeconds
        End Get
        Set(ByVal value As Boolean)
            _ShowSeconds = value
        End Set
    End Property

    <Description("Die Uhr dynamisch bei Größenänderung skalieren. Kann bei kleinen Größen nicht so gut aussehen.")> _
    <Category("Uhr")> _
    Public Property ScaleClock() As Boolean
        Get
            Return _Scale
        End Get
        Set(ByVal value As Boolean)
            _Scale = value
        End Set
    End Property

    <Description("Eigene Uhrzeit über SetTime() verwenden")> _
    <Category("Uhr")> _
    Public Property UseOwnTime() As Boolean
        Get
            Return _UseOwnTime
        End Get
        Set(ByVal value As Boolean)
            _UseOwnTime = value
            ' Own time and the system clock exclude each other: TimerClock only runs while no own
            ' time is used, which leaves SetTime as the only trigger for a new time.
            TimerClock.Enabled = (Not value)
        End Set
    End Property

    <Description("Die Ziffern auf das Ziffernblat zeichnen")> _
    <Category("Uhr")> _
    Public Property DrawDigits() As Boolean
        Get
            Return _DrawDigits
        End Get
        Set(ByVal value As Boolean)
            _DrawDigits = value
            PaintClock()
        End Set
    End Property

    Public Enum ClockMode
        Smooth
        Spring
        Normal
    End Enum

    <Description("Legt fest, wie die Uhr dargestellt wird")> _
    <Category("Uhr")> _
    Public Property RenderingMode() As ClockMode
        Get
            Return _RenderingMode
        End Get
        Set(ByVal value As ClockMode)
            _RenderingMode = value
            ' Spring and Normal move the second hand only once per second, so one tick per second
            ' suffices; Smooth needs 150 ms ticks to show fractional seconds.
            If value = ClockMode.Spring Or value = ClockMode.Normal Then
                TimerClock.Interval = 1000
            ElseIf value = ClockMode.Smooth Then
                TimerClock.Interval = 150
            End If
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Erhalte einen normalisierten Vektor
    ''' </summary>
    ''' <param name="vect">Der nicht normierte Vektor</param>
    Public Function Normalize(ByVal vect As Vector2) As Vector2
        ' Multiplies each component by one over the length; for example (3, 4) has length 5 and
        ' becomes (0.6, 0.8). A zero vector divides by a length of 0 and gives no usable
        ' direction.
        Return New Vector2(vect.Position_X * (1.0F / ((vect.Position_X ^ 2.0F) + (vect.Position_Y ^ 2.0F)) ^ 0.5), vect.Position_Y * (1.0F / ((vect.Position_X ^ 2.0F) + (vect.Position_Y ^ 2.0F)) ^ 0.5))
    End Function
    Private Function DegToRad(ByVal deg As Double) As Double
        ' For example, 180 degrees gives π.
        Return ((Math.PI / 180.0) * deg)
    End Function

    ''' <summary>
    ''' Sende die eigene Uhrzeit
    ''' </summary>
    ''' <param name="owntime">Datumsobjekt zur Repräsentation der eigenen Uhrzeit</param>
    Public Sub SetTime(ByVal owntime As Date)

        ' Does not change UseOwnTime; without it, the next TimerClock tick replaces t with
        ' Date.Now.
        t = owntime
        CalcAndDrawClock()

    End Sub

    ''' <summary>
    ''' Berechne die Positionen der Ziffernblattstriche
    ''' </summary>
    Private Sub ReCalcZiffernblatt()

        lines.Clear()
        Dim angle As Double

        ' Each step is 6 degrees. Every fifth tick, an hour mark, is bold and reaches inward to
        ' 0.9 of the radius, the others only to 0.93. teiler 60 lands on the same angle as teiler
        ' 0.
        For teiler As Integer = 0 To 60

            Dim RadFactor As Double = 1.0F
            Dim _IsBold As Boolean

            If teiler Mod 5 = 0 Then
                _IsBold = True
                RadFactor = 0.9
            Else
                _IsBold = False
                RadFactor = 0.93
            End If


            ' The first factor is 1, so angle is 6 * teiler; teiler 15 gives 90 degrees.
            angle = (360.0F / 360.0F) * (360.0F / 60.0F * teiler)
            ' Taking sin and cos of 180 - angle puts 0 degrees at the top under WPF's downward y
            ' axis and turns clockwise: angle 0 gives (0, -radius) and angle 90 gives (radius, 0)
            ' before the shift to middlePoint.
            Dim from_point As New Point(Math.Sin(DegToRad(180 - angle)) * radius, Math.Cos(DegToRad(180 - angle)) * radius)
            Dim to_point As New Point(Math.Sin(DegToRad(180 - angle)) * (radius * RadFactor), Math.Cos(DegToRad(180 - angle)) * (radius * RadFactor))

            from_point += CType(middlePoint, Vector)
            to_point += CType(middlePoint, Vector)
            ' The inner point is stored as from_Point and the rim point as to_Point.
            lines.Add(New Line(to_point, from_point, _IsBold))
        Next

    End Sub

    ''' <summary>
    ''' Neuberechnung und Neuzeichnung bei Größenänderung
    ''' </summary>
    Private Sub AnalogClock_SizeChanged(ByVal sender As Object, ByVal e As SizeChangedEventArgs) Handles Me.SizeChanged
        RefreshSizes()
        ReCalcZiffernblatt()
        ' Recomputes the hands with the new radius and middle point, so they match the rebuilt
        ' ticks.
        CalcAndDrawClock()
        PaintClock()
    End Sub
    Private Sub TimerClock_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerClock.Tick
        CalcAndDrawClock()
    End Sub

    Private Sub TimerResetSpring_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerResetSpring.Tick
        ' Stopped first so the timer fires only once per overshoot.
        TimerResetSpring.Stop()
        CalcAndDrawClock()
        ' Cleared only after the redraw: while springing is still True, CalcAndDrawClock draws the
        ' true second without adding the overshoot again or restarting this timer.
        springing = False
    End Sub

    ''' <summary>
    ''' Radius und Mittelpunkt aus der aktuellen Größe des Steuerelements
    ''' </summary>
    Private Sub RefreshSizes()
        canvasSize = New Size(ActualWidth, ActualHeight)
        ' Half the smaller side, so the dial fits; a 300 x 200 control gives radius 100 and middle
        ' point (150, 100).
        radius = CInt(Math.Min(canvasSize.Width, canvasSize.Height) / 2)
        middlePoint = New Point(canvasSize.Width / 2, canvasSize.Height / 2)
    End Sub

    ''' <summary>
    ''' Berechnet die Zeiger aus t (ohne UseOwnTime die Systemzeit) und zeichnet die Uhr. Smooth
    ''' bewegt den Sekundenzeiger mit den Millisekunden; Spring lässt ihn zuerst zu weit springen,
    ''' TimerResetSpring stellt ihn zurück.
    ''' </summary>
    Private Sub CalcAndDrawClock()
        If Not _UseOwnTime Then
            t = Date.Now
        End If
        ' Example in Smooth mode at 22:15:30.500: sek is 30.5, min is 15 + 30.5/60 ≈ 15.508 and
        ' hrs is 10 + 15.508/60 ≈ 10.258. That gives angles of 183, about 93.05 and about 307.75
        ' degrees.
        Dim sek As Double = t.Second
        If _RenderingMode = ClockMode.Smooth Then
            sek += t.Millisecond / 1000.0
        ElseIf _RenderingMode = ClockMode.Spring AndAlso Not springing Then
            sek += 0.3
            springing = True
            TimerResetSpring.Start()
        End If
        Dim min As Double = t.Minute + sek / 60
        ' Mod 12 folds the 24-hour value onto the dial, so 22 becomes 10.
        Dim hrs As Double = (t.Hour Mod 12) + min / 60

        ' 6 degrees per second or minute, 30 per hour; the tail of the second hand points the
        ' other way.
        sv_sek = ZeigerPunkt(sek * 6, radius * len_factor_sek)
        stv_sek = ZeigerPunkt(sek * 6 + 180, radius * len_factor_sek_back)
        sv_min = ZeigerPunkt(min * 6, radius * len_factor_min)
        sv_hrs = ZeigerPunkt(hrs * 30, radius * len_factor_hrs)

        PaintClock()
    End Sub

    ''' <summary>
    ''' Der Punkt im Abstand length vom Mittelpunkt, mit 0 Grad oben und im Uhrzeigersinn wie die
    ''' Striche in ReCalcZiffernblatt.
    ''' </summary>
    Private Function ZeigerPunkt(ByVal angle As Double, ByVal length As Double) As Point
        ' Same angle convention as the ticks; adding middlePoint turns the origin-relative offset
        ' into canvas coordinates.
        Return New Point(Math.Sin(DegToRad(180 - angle)) * length, Math.Cos(DegToRad(180 - angle)) * length) + CType(middlePoint, Vector)
    End Function

    Private Sub PaintClock()

        ' Every call rebuilds all shapes from scratch. Later additions draw on top, so the second
        ' hand lies over the minute hand, which lies over the hour hand.
        Me.PictureBoxAnalogueClock.Children.Clear()

        Dim shadowLength As Double
        Dim singleUnit As Double = width_zeiger_stnd

        If _Scale Then
            ' With scaling on, widths follow the size: radius 150 gives 1.5, so bold ticks and the
            ' hour hand are 3 wide, the minute hand 4.5 and the second hand 1.5.
            singleUnit = radius / 100
        End If

        ' Ziffernblatt zeichnen
        For Each clockLine As Line In lines


            ' Hour-mark ticks are drawn twice as wide as the other ticks.
            If clockLine.bold = True Then
                Dim seconds_bold As New System.Windows.Media.SolidColorBrush
                seconds_bold.Color = System.Windows.Media.Colors.Gray

                Dim myLineB As New System.Windows.Shapes.Line

                myLineB.X1 = clockLine.from_Point.X
                myLineB.Y1 = clockLine.from_Point.Y
                myLineB.X2 = clockLine.to_Point.X
                myLineB.Y2 = clockLine.to_Point.Y

                myLineB.StrokeThickness = (singleUnit * 2)
                myLineB.Stroke = seconds_bold
                Me.PictureBoxAnalogueClock.Children.Add(myLineB)

            Else

                Dim seconds As New System.Windows.Media.SolidColorBrush
                seconds.Color = System.Windows.Media.Colors.Gray

                Dim myLine As New System.Windows.Shapes.Line

                myLine.X1 = clockLine.from_Point.X
                myLine.Y1 = clockLine.from_Point.Y
                myLine.X2 = clockLine.to_Point.X
                myLine.Y2 = clockLine.to_Point.Y

                myLine.StrokeThickness = singleUnit
                myLine.Stroke = seconds
                Me.PictureBoxAnalogueClock.Children.Add(myLine)

            End If


        Next

        ' Stundenzeiger zeichnen
        Dim hours As New System.Windows.Media.SolidColorBrush
        hours.Color = System.Windows.Media.Colors.Black

        Dim myLine2 As New System.Windows.Shapes.Line

        ' Hands run from their tip to the centre.
        myLine2.X1 = sv_hrs.X
        myLine2.Y1 = sv_hrs.Y
        myLine2.X2 = middlePoint.X
        myLine2.Y2 = middlePoint.Y

        myLine2.StrokeThickness = (singleUnit * 2)
        myLine2.Stroke = hours
        Me.PictureBoxAnalogueClock.Children.Add(myLine2)

        ' Minutenzeiger zeichnen
        Dim minutes As New System.Windows.Media.SolidColorBrush
        minutes.Color = System.Windows.Media.Colors.Black

        Dim myLine3 As New System.Windows.Shapes.Line

        myLine3.X1 = sv_min.X
        myLine3.Y1 = sv_min.Y
        myLine3.X2 = middlePoint.X
        myLine3.Y2 = middlePoint.Y

        myLine3.StrokeThickness = (singleUnit * 3)
        myLine3.Stroke = minutes
        Me.PictureBoxAnalogueClock.Children.Add(myLine3)

        ' Sekundenzeiger zeichnen
        If ShowSeconds = True Then

            Dim seconds As New System.Windows.Media.SolidColorBrush
            seconds.Color = System.Windows.Media.Colors.Gray

            Dim myLine4 As New System.Windows.Shapes.Line

            ' The second hand runs from its tail through the centre to its tip.
            myLine4.X1 = stv_sek.X
            myLine4.Y1 = stv_sek.Y
            myLine4.X2 = sv_sek.X
            myLine4.Y2 = sv_sek.Y

            myLine4.StrokeThickness = singleUnit
            myLine4.Stroke = seconds
            Me.PictureBoxAnalogueClock.Children.Add(myLine4)

        End If

        Dim currentFormColor As New Color


        currentFormColor.A = 255
        currentFormColor.B = 80
        currentFormColor.R = 80
        currentFormColor.G = 80

        shadowLength = singleUnit * 6

        Dim middleEllipse As New System.Windows.Shapes.Ellipse

    End Sub

End Class

''' <summary>
''' One dial tick segment between two canvas points, with bold marking the hour positions.
''' </summary>
Public Class Line

    Public Sub New(ByVal from_point As Point, ByVal to_point As Point, ByVal bold As Boolean)
        Me.from_Point = from_point
        Me.to_Point = to_point
        Me.bold = bold
    End Sub

    Public Property from_Point As Point
    Public Property to_Point As Point
    Public Property bold As Boolean

End Class
