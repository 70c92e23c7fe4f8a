' Draws a list of key/value pairs inside PictureBoxChart as vertical bars, horizontal bars or a
' pie, depending on orientation. Setting values or orientation, and resizing the picture box, each
' call Refresh, so all drawing happens in the Paint handler, which recomputes every shape from the
' current size. While drawing bars, Paint refills balken_list with each bar's rectangle and key.
' MouseMove hit-tests the pointer against that list to show the key as a tooltip. UIElement is the
' record that pairs a hit rectangle with its tooltip text.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
<Serializable()> _
Public Class Chart
    
 
    Private _values As New List(Of DiagramValue)
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property values As List(Of DiagramValue)
        Get
            Return _values
        End Get
        Set(ByVal value As List(Of DiagramValue))
            ' Refresh repaints at once, so a new list shows immediately; assigning Nothing leaves
            ' only the background, because Paint skips drawing when the list is Nothing.
            _values = value
            PictureBoxChart.Refresh()
        End Set
    End Property

     
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Private _direction As Direction
    ''' <summary>
    ''' Selects which branch of the Paint handler draws the chart; the setter repaints so the new
    ''' layout appears at once.
    ''' </summary>
    Public Property orientation As Direction
        Get
            Return _direction
        End Get
        Set(ByVal value As Direction)
            _direction = value
            PictureBoxChart.Refresh()
        End Set
    End Property

    ''' <summary>
    ''' Hit rectangles of the bars from the latest paint, cleared and rebuilt by both bar branches;
    ''' the Pie branch leaves it unchanged.
    ''' </summary>
    Private balken_list As New List(Of UIElement)

    ''' <summary>
    ''' Tooltip text shown last; because the comparison is by text, moving between bars that share
    ''' the same key does not show the tooltip again.
    ''' </summary>
    Private last_selected_balken As String

    Private Sub PictureBoxChart_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBoxChart.MouseMove
        Dim p As Point = PointToClient(MousePosition)
        ' A 1x1 rectangle at the pointer turns IntersectsWith into a point-in-rectangle test.
        Dim myRectangle = New Rectangle(p, New Size(1, 1))
        For Each rec As UIElement In balken_list
            If myRectangle.IntersectsWith(rec.rectangle) Then
                ' Showing only on a change of key keeps the tooltip from being reopened on every
                ' mouse move over the same bar.
                If rec.tooltip <> last_selected_balken Then
                    ToolTip1.Show(rec.tooltip, PictureBoxChart)
                    last_selected_balken = rec.tooltip
                End If

            End If
        Next

    End Sub


    Public Enum Direction
        BarHorizontal
        BarVertical
        Pie
    End Enum
    Private Sub PictureBoxChart_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBoxChart.Paint
        With e.Graphics
            .TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias
        End With
        
        ' With a transparent BackColor nothing is cleared, so whatever lies underneath stays
        ' visible.
        If Not Me.BackColor = Color.Transparent Then
            e.Graphics.Clear(Me.BackColor)
        End If

        If _values IsNot Nothing Then
            Dim zeichenfläche As Size = New Size(PictureBoxChart.Size.Width - 1, PictureBoxChart.Size.Height - 1)

            '''''''Bar Chart
            ''Maximalwert suchen
            Dim maxValue As Double = 0
            ' maxValue starts at 0, so it ends as the largest value or 0 if no value is positive;
            ' the bar lengths below are scaled against it.
            For Each b As DiagramValue In _values
                If b.value > maxValue Then
                    maxValue = b.value
                End If
            Next

            If _direction = Direction.BarVertical Then

                'Pro Balken die Breite errechnen
                Dim balkenbreite As Double = zeichenfläche.Width / (_values.Count + 1)
                ' Bar widths and gaps fill the width exactly: with 3 values and a drawing width of
                ' 400, each bar is 400/4 = 100 wide and each gap 100/2 = 50, giving bars at 0-100,
                ' 150-250 and 300-400. A single value gets a width of 200 and no gap.
                Dim balkenabstand As Double = If(_values.Count > 1, balkenbreite / (_values.Count - 1), 0)

                ' Cleared before each redraw so the hit list matches only the bars of this paint.
                balken_list.Clear()

                With e.Graphics
                    Dim counter As Double = 0
                    For Each dv As DiagramValue In _values
                        ' The largest value reaches the full height; with no value above 0 every
                        ' bar is 0 high. Coordinates are rounded to whole pixels when the Points
                        ' are built.
                        Dim hoehe As Double = If(maxValue = 0, 0, dv.value * (zeichenfläche.Height) / maxValue)
                        Dim startup As Point = New Point(counter, zeichenfläche.Height - hoehe)
                        counter += balkenbreite
                        Dim startdown As New Point(counter, zeichenfläche.Height)
                        ' Subtracting the corners gives the bar's width and height, which the
                        ' Rectangle constructor takes as a size.
                        Dim dimensions As Point = startdown - startup
                        counter += balkenabstand

                        Dim BackgroundGradient As New LinearGradientBrush(startup, startup + dimensions, Color.FromArgb(255, 158, 180, 203), Color.FromArgb(255, 63, 94, 128))

                        .FillRectangle(BackgroundGradient, New Rectangle(startup, dimensions))
                        ' Each bar gets its own brush, disposed right after filling to release its
                        ' GDI+ resources.
                        BackgroundGradient.Dispose()

                        'Kante um den Balken
                        .DrawRectangle(Pens.Black, New Rectangle(startup, dimensions))
                        'Schraffur 
                        .DrawRectangle(Pens.White, New Rectangle(startup + New Point(1, 1), dimensions - New Point(2, 2)))


                        balken_list.Add(New UIElement(New Rectangle(startup, dimensions), dv.key))

                        'Text einfügen
                        Dim myfont As Font = New Font("Segoe UI", 15)
                        Dim schriftpassend As Boolean = True

                        ' Starting at 15, the font shrinks in 0.2 steps until the text plus a
                        ' 20-pixel margin fits the bar's height and its line height plus 4 fits
                        ' the bar's width, since the label is drawn rotated along the bar.
                        While Not ((.MeasureString(dv.key, myfont).Width + 20 < hoehe) And (.MeasureString(dv.key, myfont).Height + 4 < balkenbreite))
                            myfont = New Font(myfont.FontFamily, myfont.Size - 0.2)
                            ' At size 4 or below the search stops and the bar gets no label.
                            If myfont.Size <= 4 Then
                                schriftpassend = False
                                Exit While
                            End If
                        End While
                        If schriftpassend Then
                            Dim MessgroeßeText = .MeasureString(dv.key, myfont)
                            ' counter is already past this bar and its gap, so stepping back gives
                            ' the bar's centre: with the example above, the first bar's centre is
                            ' 150 - 50 - 50 = 50.
                            Dim hoeheMitte = counter - balkenabstand - (balkenbreite / 2)
                            .RotateTransform(-90)
                            ' After a -90 degree rotation a point (x, y) lands on screen at (y,
                            ' -x), so this start point sits 10 pixels above the bottom edge,
                            ' centred on the bar, and the text runs upward.
                            .DrawString(dv.key, myfont, Brushes.White, New Point(0 - (zeichenfläche.Height - 10), hoeheMitte - (MessgroeßeText.Height / 2)))
                            ' Resetting the transform keeps the next bar's rectangles from being
                            ' drawn rotated.
                            .ResetTransform()
                        End If


                    Next
                End With
            ElseIf _direction = Direction.BarHorizontal Then



                'Pro Balken die Breite errechnen
                Dim balkenhöhe As Double = zeichenfläche.Height / (_values.Count + 1)
                ' Same spacing rule as the vertical branch, applied along the height.
                Dim balkenabstand As Double = If(_values.Count > 1, balkenhöhe / (_values.Count - 1), 0)

                balken_list.Clear()

                With e.Graphics
                    Dim counter As Double = 0
                    For Each dv As DiagramValue In _values
                        Dim breite As Double = If(maxValue = 0, 0, dv.value * zeichenfläche.Width / maxValue)
                        Dim startleft As Point = New Point(0, counter)
                        counter += balkenhöhe
                        Dim startright As New Point(breite, counter)
                        Dim dimensions As Point = startright - startleft
                        counter += balkenabstand

                        Dim BackgroundGradient As New LinearGradientBrush(startleft, startleft + dimensions, Color.FromArgb(255, 158, 180, 203), Color.FromArgb(255, 63, 94, 128))

                        .FillRectangle(BackgroundGradient, New Rectangle(startleft, dimensions))
                        BackgroundGradient.Dispose()

                        'Kante um den Balken
                        .DrawRectangle(Pens.Black, New Rectangle(startleft, dimensions))
                        'Schraffur 
                        .DrawRectangle(Pens.White, New Rectangle(startleft + New Point(1, 1), dimensions - New Point(2, 2)))


                        balken_list.Add(New UIElement(New Rectangle(startleft, dimensions), dv.key))

                        'Text einfügen
                        Dim myfont As Font = New Font("Segoe UI", 15)
                        Dim schriftpassend As Boolean = True

                        ' Same shrinking rule, but the text width is checked against the bar
                        ' length and the line height against the bar thickness.
                        While Not ((.MeasureString(dv.key, myfont).Width + 20 < breite) And (.MeasureString(dv.key, myfont).Height + 4 < balkenhöhe))
                            myfont = New Font(myfont.FontFamily, myfont.Size - 0.2)
                            If myfont.Size <= 4 Then
                                schriftpassend = False
                                Exit While
                            End If
                        End While
                        If schriftpassend Then
                            Dim MessgroeßeText = .MeasureString(dv.key, myfont)
                            Dim breiteMitte = counter - balkenabstand - (balkenhöhe / 2)
                            ' Labels start 10 pixels from the left edge and are centred vertically
                            ' on the bar.
                            .DrawString(dv.key, myfont, Brushes.White, New Point(10, breiteMitte - (MessgroeßeText.Height / 2)))
                        End If


                    Next
                End With

            ElseIf _direction = Direction.Pie Then
                'PieChart zeichnen
                Dim radius As Double = Math.Min(zeichenfläche.Height, zeichenfläche.Width) / 2
                ' Half the shorter side as radius keeps the whole circle inside the picture box.
                Dim mittelpunkt As New Point(zeichenfläche.Width / 2, zeichenfläche.Height / 2)

                'summe errechnen
                Dim summe As Double = 0
                With e.Graphics
                    For Each dv As DiagramValue In _values
                        summe += dv.value
                    Next
                    ' Running start angle in degrees; GDI+ measures angles clockwise from the
                    ' positive x-axis, so the first slice starts at the right and each slice
                    ' follows the previous one.
                    Dim zähler As Double = 0
                    'Stückzahl in Grad umrechnenen
                    For Each dv As DiagramValue In _values
                        ' Each share is converted to degrees, for example values 1, 1 and 2 give
                        ' 90, 90 and 180 degrees. A sum of 0 gives slices of 0 degrees.
                        Dim stückzahl As Double = If(summe = 0, 0, dv.value * 360 / summe)
                        Dim randomoffset As New Random
                        Dim BackgroundGradient As New LinearGradientBrush(New Point(stückzahl, stückzahl), New Point(zähler + radius, zähler + radius), Color.FromArgb(255, 158, 180, 203), Color.FromArgb(255, 63, 94, 128))
                        ' The square bounding box is centred on the midpoint, which makes FillPie
                        ' draw a circle rather than an ellipse.
                        .FillPie(BackgroundGradient, New Rectangle(mittelpunkt.X - radius, mittelpunkt.Y - radius, radius * 2, radius * 2), zähler, stückzahl)
                        BackgroundGradient.Dispose()
                        zähler += stückzahl
                    Next

                End With

            End If

        End If


    End Sub

  
    Private Sub PictureBoxChart_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBoxChart.Resize
        ' All geometry is derived from the current size, so a resize needs a full repaint.
        PictureBoxChart.Refresh()
    End Sub
End Class

''' <summary>
''' Pairs a bar's on-screen rectangle with the text shown as its tooltip.
''' </summary>
Public Class UIElement
    Public Sub New(ByVal rect As Rectangle, ByVal tt As String)
        _rectangle = rect
        _tooltip = tt
    End Sub

    Private _rectangle As Rectangle
    Private _tooltip As String
    Public Property rectangle As Rectangle
        Get
            Return _rectangle
        End Get
        Set(ByVal value As Rectangle)
            _rectangle = value
        End Set
    End Property

    Public Property tooltip As String
        Get
            Return _tooltip
        End Get
        Set(ByVal value As String)
            _tooltip = value
        End Set
    End Property
End Class
