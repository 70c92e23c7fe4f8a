' A WPF payment dialog that computes the change for a cash payment and splits it into counts per
' denomination. The caller sets ZuZahlen and Gegeben before the window loads. Window_Loaded fills
' the labels and runs Aktualisiere, which shows Gegeben minus ZuZahlen and breaks a positive
' result down greedily from 500 to 0.01. Typing in txt_Gegeben, or pressing a denomination button
' (which rewrites the text), raises TextChanged, and that reruns Aktualisiere when the text
' parses. On closing, a numeric entry is copied back to the main instance's txt_Gegeben.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class BezahlDetails

    ''' <summary>
    ''' Amount due. It must be set before the window loads, because Window_Loaded formats it into
    ''' both due-amount labels and Aktualisiere subtracts it.
    ''' </summary>
    Public ZuZahlen As Double = 0
    ''' <summary>
    ''' Its initial value is put into the text box on load; afterwards Aktualisiere overwrites it
    ''' with whatever the text box parses to.
    ''' </summary>
    Public Gegeben As Double = 0
    ''' <summary>
    ''' Gegeben minus ZuZahlen; a negative value means the customer has not yet paid enough.
    ''' </summary>
    Public Rueckgeld As Double = 0


    Public Sub New()
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' The window has an HWND only from this point on, and ExtendGlass needs that handle, so the
    ''' call cannot happen in the constructor.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(e As EventArgs)
        MyBase.OnSourceInitialized(e)
        ExtendGlass()
    End Sub
    Private Declare Sub DwmIsCompositionEnabled Lib "dwmapi.dll" (ByRef b As Boolean)
    Private Declare Sub DwmExtendFrameIntoClientArea Lib "dwmapi.dll" (ByVal hWnd As IntPtr, ByRef pMarInset As Margins)
    ''' <summary>
    ''' Field order Left, Right, Top, Bottom matches the layout dwmapi expects for the margins
    ''' argument. The Double sides of the Thickness are converted to Integer here.
    ''' </summary>
    Private Structure Margins
        Public Left, Right, Top, Bottom As Integer
        Public Sub New(ByVal t As Thickness)
            Left = t.Left
            Right = t.Right
            Top = t.Top
            Bottom = t.Bottom
        End Sub
    End Structure
    ''' <summary>
    ''' When composition is off, the handle is zero, or any DWM call throws, the window keeps its
    ''' normal background because the empty Catch ignores the failure.
    ''' </summary>
    Private Sub ExtendGlass()
        Dim compEnabled As Boolean
        Try
            DwmIsCompositionEnabled(compEnabled)
            If compEnabled Then
                Dim handle As IntPtr = New System.Windows.Interop.WindowInteropHelper(Me).Handle
                If handle <> IntPtr.Zero Then
                    ' Both the WPF background and the HWND composition target must be transparent;
                    ' otherwise they would paint over the extended frame.
                    Background = Brushes.Transparent
                    System.Windows.Interop.HwndSource.FromHwnd(handle).CompositionTarget.BackgroundColor = System.Windows.Media.Colors.Transparent
                    ' A Thickness of -1 gives -1 on every side, which extends the frame over the
                    ' whole client area.
                    DwmExtendFrameIntoClientArea(handle, New Margins(New Thickness(-1)))
                End If
            End If
        Catch
        End Try


    End Sub

    Private Sub Aktualisiere()
        Gegeben = Convert.ToDouble(txt_Gegeben.Text)
        Rueckgeld = Gegeben - ZuZahlen
        lbl_Rueckgeld.Text = FormatBetrag(Rueckgeld) & " " & My.Settings.Waehrung
        lbl_Rueckgeld2.Text = FormatBetrag(Rueckgeld) & " " & My.Settings.Waehrung

        ' A shortfall shows both labels in warning colours and sets the blur radius to 10; a zero
        ' or positive result resets them.
        If Rueckgeld < 0 Then
            lbl_Rueckgeld.Foreground = Windows.Media.Brushes.Red
            lbl_Rueckgeld2.Foreground = Windows.Media.Brushes.OrangeRed
            RueckBlurEffect.Radius = 10
        Else
            lbl_Rueckgeld.Foreground = Windows.Media.Brushes.Black
            lbl_Rueckgeld2.Foreground = Windows.Media.Brushes.White
            RueckBlurEffect.Radius = 0
        End If


        ' Rounded to cents first: 0.1 of change may come out of the subtraction as 0.0999…
        Dim t As Double = Math.Round(Rueckgeld, 2)

        Dim h500, h200, h100, h50, h20, h10, h5, h2, h1 As Integer
        Dim c50, c20, c10, c5, c2, c1 As Integer

        h500 = 0
        h200 = 0
        h100 = 0
        h50 = 0
        h20 = 0
        h10 = 0
        h5 = 0
        h2 = 0
        h1 = 0
        c50 = 0
        c20 = 0
        c10 = 0
        c5 = 0
        c2 = 0
        c1 = 0

        ' Zero change or a shortfall skips the breakdown, so every count below stays 0.
        If t <= 0 Then
        Else
            ' Greedy breakdown that always takes the largest denomination that still fits.
            ' Example: 37.85 takes 20, 10, 5, 2, 0.5, 0.2, 0.1 and 0.05 once each and ends at
            ' exactly 0.
            Do Until t <= 0
                If t >= 500 Then
                    t -= 500
                    h500 += 1
                ElseIf t >= 200 Then
                    t -= 200
                    h200 += 1
                ElseIf t >= 100 Then
                    t -= 100
                    h100 += 1
                ElseIf t >= 50 Then
                    t -= 50
                    h50 += 1
                ElseIf t >= 20 Then
                    t -= 20
                    h20 += 1
                ElseIf t >= 10 Then
                    t -= 10
                    h10 += 1
                ElseIf t >= 5 Then
                    t -= 5
                    h5 += 1
                ElseIf t >= 2 Then
                    t -= 2
                    h2 += 1
                ElseIf t >= 1 Then
                    t -= 1
                    h1 += 1
                ElseIf t >= 0.5 Then
                    t -= 0.5
                    c50 += 1
                ElseIf t >= 0.2 Then
                    t -= 0.2
                    c20 += 1
                ElseIf t >= 0.1 Then
                    t -= 0.1
                    c10 += 1
                ElseIf t >= 0.05 Then
                    t -= 0.05
                    c5 += 1
                ElseIf t >= 0.02 Then
                    t -= 0.02
                    c2 += 1
                ElseIf t >= 0.01 Then
                    t -= 0.01
                    c1 += 1
                End If
                ' Rounding after each subtraction stops binary drift. Without it, t could stay at
                ' something like 0.0099…, match no branch, and loop forever.
                t = Math.Round(t, 2)
            Loop
        End If

        ' Counts go to one text block per denomination, including all zeros when no change is due.
        TextBlock_500E.Text = h500.ToString
        TextBlock_200E.Text = h200.ToString
        TextBlock_100E.Text = h100.ToString
        TextBlock_50E.Text = h50.ToString
        TextBlock_20E.Text = h20.ToString
        TextBlock_10E.Text = h10.ToString
        TextBlock_5E.Text = h5.ToString
        TextBlock_2E.Text = h2.ToString
        TextBlock_1E.Text = h1.ToString
        TextBlock_50C.Text = c50.ToString
        TextBlock_20C.Text = c20.ToString
        TextBlock_10C.Text = c10.ToString
        TextBlock_5C.Text = c5.ToString
        TextBlock_2C.Text = c2.ToString
        TextBlock_1C.Text = c1.ToString
    End Sub

    ''' <summary>
    ''' Non-numeric text is not copied back, so the main window keeps its previous value.
    ''' </summary>
    Private Sub BezahlDetails_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If GlobalModule.IsNumeric(txt_Gegeben.Text) Then
            MainInstance.txt_Gegeben.Text = txt_Gegeben.Text
        End If
    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded

        ' The Double is converted to text with the current culture; the assignment can itself
        ' raise TextChanged.
        txt_Gegeben.Text = Gegeben
        lbl_ZuZahlen.Text = Format(ZuZahlen, "0.00") & " " & My.Settings.Waehrung
        lbl_ZuZahlen2.Text = Format(ZuZahlen, "0.00") & " " & My.Settings.Waehrung
        lbl_Gegeben_Waehrung.Text = My.Settings.Waehrung
        lbl_Gegeben_Waehrung2.Text = My.Settings.Waehrung
        ' Selecting the prefilled amount lets the first keystroke replace it.
        txt_Gegeben.SelectAll()
        ' The explicit call makes sure the labels are filled even if the assignment above left the
        ' text unchanged and raised no TextChanged.
        Aktualisiere()
    End Sub

    Private Sub txt_Gegeben_KeyDown(sender As Object, e As KeyEventArgs) Handles txt_Gegeben.KeyDown
        If e.Key = Key.Return Then
            ' Closing goes through BezahlDetails_Closing, so Enter also copies the entry back to
            ' the main window.
            Me.Close()
        End If
    End Sub

    Private Sub txt_Gegeben_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txt_Gegeben.TextChanged
        Dim wert As String = txt_Gegeben.Text

        Dim zahl As Double

        ' Empty or partial input such as "-" fails TryParse and leaves the labels showing the last
        ' valid result.
        If Double.TryParse(wert, zahl) Then
            Aktualisiere()
        End If

    End Sub

    ''' <summary>
    ''' Every denomination button follows this pattern: add the coin or note value to the parsed
    ''' entry and write it back through FormatBetrag, which triggers TextChanged and therefore
    ''' Aktualisiere. Example: "12,30" plus 0.01 becomes 12.31 as formatted by FormatBetrag.
    ''' </summary>
    Private Sub Button_1C_Click(sender As Object, e As RoutedEventArgs) Handles Button_1C.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            txt_Gegeben.Text = FormatBetrag(nummer + 0.01)
        Else
            ' Unparsable text is replaced by the button's value alone; the fractional fallbacks
            ' are written with a comma as decimal separator.
            txt_Gegeben.Text = "0,01"
        End If
    End Sub

    Private Sub Button_2C_Click(sender As Object, e As RoutedEventArgs) Handles Button_2C.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            txt_Gegeben.Text = FormatBetrag(nummer + 0.02)
        Else
            txt_Gegeben.Text = "0,02"
        End If
    End Sub

    Private Sub Button_5C_Click(sender As Object, e As RoutedEventArgs) Handles Button_5C.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            txt_Gegeben.Text = FormatBetrag(nummer + 0.05)
        Else
            txt_Gegeben.Text = "0,05"
        End If
    End Sub

    Private Sub Button_10C_Click(sender As Object, e As RoutedEventArgs) Handles Button_10C.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            txt_Gegeben.Text = FormatBetrag(nummer + 0.1)
        Else
            txt_Gegeben.Text = "0,1"
        End If
    End Sub

    Private Sub Button_20C_Click(sender As Object, e As RoutedEventArgs) Handles Button_20C.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            txt_Gegeben.Text = FormatBetrag(nummer + 0.2)
        Else
            txt_Gegeben.Text = "0,2"
        End If
    End Sub

    Private Sub Button_50C_Click(sender As Object, e As RoutedEventArgs) Handles Button_50C.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            txt_Gegeben.Text = FormatBetrag(nummer + 0.5)
        Else
            txt_Gegeben.Text = "0,5"
        End If
    End Sub

    Private Sub Button_1E_Click(sender As Object, e As RoutedEventArgs) Handles Button_1E.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            ' Whole-unit buttons use the same add-or-replace rule, with integer fallback text.
            txt_Gegeben.Text = FormatBetrag(nummer + 1)
        Else
            txt_Gegeben.Text = "1"
        End If
    End Sub

    Private Sub Button_2E_Click(sender As Object, e As RoutedEventArgs) Handles Button_2E.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            txt_Gegeben.Text = FormatBetrag(nummer + 2)
        Else
            txt_Gegeben.Text = "2"
        End If
    End Sub

    Private Sub Button_5E_Click(sender As Object, e As RoutedEventArgs) Handles Button_5E.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            txt_Gegeben.Text = FormatBetrag(nummer + 5)
        Else
            txt_Gegeben.Text = "5"
        End If
    End Sub

    Private Sub Button_10E_Click(sender As Object, e As RoutedEventArgs) Handles Button_10E.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            txt_Gegeben.Text = FormatBetrag(nummer + 10)
        Else
            txt_Gegeben.Text = "10"
        End If
    End Sub

    Private Sub Button_20E_Click(sender As Object, e As RoutedEventArgs) Handles Button_20E.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            txt_Gegeben.Text = FormatBetrag(nummer + 20)
        Else
            txt_Gegeben.Text = "20"
        End If
    End Sub

    Private Sub Button_50E_Click(sender As Object, e As RoutedEventArgs) Handles Button_50E.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            txt_Gegeben.Text = FormatBetrag(nummer + 50)
        Else
            txt_Gegeben.Text = "50"
        End If
    End Sub

    Private Sub Button_100E_Click(sender As Object, e As RoutedEventArgs) Handles Button_100E.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            txt_Gegeben.Text = FormatBetrag(nummer + 100)
        Else
            txt_Gegeben.Text = "100"
        End If
    End Sub

    Private Sub Button_200E_Click(sender As Object, e As RoutedEventArgs) Handles Button_200E.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            txt_Gegeben.Text = FormatBetrag(nummer + 200)
        Else
            txt_Gegeben.Text = "200"
        End If
    End Sub

    Private Sub Button_500E_Click(sender As Object, e As RoutedEventArgs) Handles Button_500E.Click
        Dim nummer As Double = 0.0
        If Double.TryParse(txt_Gegeben.Text, nummer) Then
            txt_Gegeben.Text = FormatBetrag(nummer + 500)
        Else
            txt_Gegeben.Text = "500"
        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        ' Resetting to "0" triggers a recompute that shows the full amount due as a negative
        ' change.
        txt_Gegeben.Text = "0"
    End Sub

    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        ' Closing here also runs BezahlDetails_Closing, so the current entry is copied back
        ' exactly as with Enter.
        Me.Close()
    End Sub
End Class
