' Runs the point-of-sale bill in the main ribbon window. Text from the input box or the clipboard
' goes to Einkaufen, which does one of four things: runs a numbered command, opens a manual price
' dialog, adds a percentage discount line, or looks up a product and adds it through
' AddToRechnung. Most edits to currentRechnung are followed by AktualisiereRechnung and by
' bc.updateBill with the bill's RID. AktualisiereRechnung recomputes line totals and counts, then
' refreshes the list, the customer monitor and the cross-bill overview. The three delete paths
' check the user's rank and the User_Storno setting before asking for admin rights. Sold items are
' summed per day, product, user and payment method by AddToStatistics.
Imports System.Net.Mail
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Windows.Threading

Partial Public Class MainWindow
    Inherits Fluent.RibbonWindow

    ''' <summary>
    ''' The bill that every edit, delete and mark handler here works on. GetCurrentPrice,
    ''' AktualisierePreis and AktualisiereRechnung accept Nothing, but the delete, mark and
    ''' Einkaufen paths dereference it, so it must be set before input is processed.
    ''' </summary>
    Public WithEvents currentRechnung As Rechnung
    ''' <summary>
    ''' Collects products added through AddToRechnung with addtonewlist set. Einkaufen always sets
    ''' it, so every product scanned or typed in ends up here as well as on the bill. Matching IDs
    ''' are merged into one entry.
    ''' </summary>
    Public newAddedProducts As New List(Of Produkt)
    Private ziffernblock_mode As Integer = Ziffernblock_Modus.Einkaufen
    Private WithEvents focuser, focuser2 As New Windows.Forms.Timer
    Private WithEvents timer_refreshbills_from_server As New Windows.Forms.Timer
    Public WithEvents clock As New Windows.Forms.Timer
    Public WithEvents clipboardwatcher As New Windows.Forms.Timer
    Public WithEvents KeyPass_LogOutWatcher As New Windows.Forms.Timer
    Public ZuZahlen As Double = 0
    Public last_input_1 As String = ""
    Public payed_method As Bezahlmethode = Bezahlmethode.Bar
    Public WithEvents ni As New Windows.Forms.NotifyIcon
    Private AutoRabDone As Boolean = False
    Private setTipColorBack As Boolean = True
    Private DefaultFastAccesDialogCaption As String = "Bitte geben Sie eine Produkt-ID oder einen anderen Befehl ein, welcher auf den Schnellzugriff gelegt werden soll."
    ''' <summary>
    ''' Last clipboard text already turned into a command. It is compared against the clipboard on
    ''' every clipboardwatcher tick.
    ''' </summary>
    Private lastclipboardtext As String = ""
    Private myJumpList As New System.Windows.Shell.JumpList
    Private ContextMenuStrip_NotifyIcon As New Windows.Forms.ContextMenuStrip

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Verhindert JSScript Errors. The Following wb property must be initialized (1)
    ''' Make the following function callable and add the following function refrence directly after InitializeComponent (2)
    ''' </summary>
    ''' <param name="wb">WebBrowser Instance</param>
    ''' <param name="Hide">Hide or Show Errors</param>
    Public Sub HideScriptErrors(ByVal wb As System.Windows.Controls.WebBrowser, ByVal Hide As Boolean)
        Dim fiComWebBrowser As System.Reflection.FieldInfo = GetType(System.Windows.Controls.WebBrowser).GetField("_axIWebBrowser2", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)

        If fiComWebBrowser Is Nothing Then Return

        Dim objComWebBrowser As Object = fiComWebBrowser.GetValue(wb)

        If objComWebBrowser Is Nothing Then Return

        ' Silent is set late-bound on the COM object, because that object's type is only known at
        ' run time.
        objComWebBrowser.[GetType]().InvokeMember("Silent", System.Reflection.BindingFlags.SetProperty, Nothing, objComWebBrowser, New Object() {Hide})
    End Sub
    ''' <summary>
    ''' Prüft, ob die Textzwischenablage verändert wurde.
    ''' </summary>
    Private Sub clipboardwatcher_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles clipboardwatcher.Tick
        ' Any clipboard text that differs from the last one handled is run as if it had been
        ' typed. Copying "00" therefore pays the bill, and copying a product ID adds that product.
        If My.Computer.Clipboard.GetText() <> lastclipboardtext Then
            ' This is stored before processing, and later ticks compare against it so the same
            ' text is not added twice, even by a tick while Einkaufen shows a dialog.
            lastclipboardtext = My.Computer.Clipboard.GetText()
            ' The text goes through the input box so that the shown text matches the command.
            ' Reset then clears the box again.
            TextBox_Eingabe.Text = My.Computer.Clipboard.GetText
            Einkaufen(TextBox_Eingabe.Text)
            Reset()
        End If
    End Sub
    ''' <summary>
    ''' Aktualisiert aktuellen Gesamtpreis mit allen Listitems.
    ''' </summary>
    Private Sub RefreshOverAllPrice()
        ' Recomputes each line total as unit price times amount before the bill is passed on and
        ' redrawn. Example: Preis 2.5 with Amount 4 gives OverAllPrice 10.
        For Each item As Produkt In currentRechnung.Products
            item.OverAllPrice = item.Preis * item.Amount
        Next

        bc.updateBill(currentRechnung.RID, currentRechnung)
        AktualisiereRechnung()
    End Sub
    ''' <returns>Gibt die nächste Rechnungsnummer zurück.</returns>
    Public Function GetNextRechnungsNummer() As String
        ' A new InvoiceCounterControl is created on the global connection for each call, so every
        ' call asks it for a fresh number.
        Return New InvoiceCounterControl(GlobalDbConnection).getNextNumber()
    End Function
    ''' <summary>
    ''' Füge neues Produkt auf einer Rechnung hinzu
    ''' </summary>
    Private Function AddNewProduct(ByVal additem As Produkt, ByVal amount As Double, ByVal rech As Rechnung) As Produkt

        ' Builds a copy of the product's fields so the bill line has its own Amount and
        ' OverAllPrice. Changing the line then never changes the catalog object passed in.
        Dim item = New Produkt(additem.ID, additem.Name, additem.Preis, additem.Beschr, additem.Lager, additem.MwSt, additem.Bild, additem.Erledigt, additem.EKPreis)
        item.Amount = amount
        item.OverAllPrice = item.Preis * item.Amount

        rech.Products.Add(item)
        Return item
    End Function
    ''' <summary>
    ''' Fügt neues Produkt hinzu.
    ''' </summary>
    Public Function AddToRechnung(ByVal Rech As Rechnung, ByVal additem As Produkt, ByVal amount As Double, Optional ByVal addnew As Boolean = False, Optional ByVal addtonewlist As Boolean = False) As Produkt
        Dim item As Produkt
        ' addnew forces a separate line even when the same ID is already on the bill. Einkaufen
        ' uses this while Shift is held.
        If addnew Then
            item = AddNewProduct(additem, amount, Rech)
        Else
            If GlobalModule.ExistsUnerledigtProductOnBill(additem.ID, Rech) Then
                Dim existingitem As Produkt = GlobalModule.GetUnerledigtProductOnBill(additem.ID, Rech)

                ' A matching line already marked Erledigt is never increased; a fresh line is
                ' added instead. Example: COLA x2 open plus 3 gives COLA x5 with OverAllPrice =
                ' Preis*5.
                If existingitem.Erledigt = True Then
                    item = AddNewProduct(additem, amount, Rech)
                Else
                    existingitem.Amount += amount
                    existingitem.OverAllPrice = existingitem.Preis * existingitem.Amount

                    item = existingitem
                End If
            Else
                item = AddNewProduct(additem, amount, Rech)
            End If
        End If

        If addtonewlist = True Then
            ' The list belongs to the main instance, not to Rech, and receives the original
            ' additem object rather than the bill line.
            AddToNewProductsList(GlobalModule.MainInstance.newAddedProducts, additem, amount)
        End If

        ' The screen is refreshed before the bill is passed to bc.updateBill, so the displayed
        ' totals do not wait on that call.
        AktualisiereRechnung()
        bc.updateBill(Rech.RID, Rech)
        Return item
    End Function
    ''' <summary>
    ''' Fügt ein neues Produkt einer Liste hinzu.
    ''' </summary>
    ''' <param name="NewProductsList">Liste, in die das Produkt eingefügt werden soll.</param>
    ''' <param name="additem">Das Produkt, das hinzugefügt werden soll.</param>
    ''' <param name="amount">Die Anzahl, um die das Produkt vergrößert werden soll.</param>
    Public Sub AddToNewProductsList(ByVal NewProductsList As List(Of Produkt), ByVal additem As Produkt, ByVal amount As Double)
        Dim item As Produkt
        ' The plain list is wrapped in a throwaway Rechnung only so the bill lookup helpers in
        ' GlobalModule can search it.
        If GlobalModule.ExistsProductOnBill(additem.ID, New Rechnung("", NewProductsList, False, "dummy", "")) Then
            Dim existingproduct As Produkt = GlobalModule.GetProductOnBill(additem.ID, New Rechnung("", NewProductsList, False, "dummy", ""))
            existingproduct.Amount += amount
            existingproduct.OverAllPrice = existingproduct.Preis * existingproduct.Amount

            item = existingproduct
        Else
            ' The product passed in is stored itself, not a copy. Its Amount and OverAllPrice are
            ' overwritten with this call's amount.
            item = additem
            item.Amount = amount
            item.OverAllPrice = item.Preis * item.Amount

            NewProductsList.Add(item)
        End If
    End Sub
    ''' <summary>
    ''' Löscht das letzte Produkt in der Rechnung.
    ''' </summary>
    Private Sub DelLast()
        ' An empty bill is left as it is, without a refresh or an update call.
        If currentRechnung.Products.Count <> 0 Then
            currentRechnung.Products.RemoveAt(currentRechnung.Products.Count - 1)
            AktualisiereRechnung()
            bc.updateBill(currentRechnung.RID, currentRechnung)
        End If
    End Sub
    ''' <summary>
    ''' Löscht das letzte Produkt in der Rechnung.
    ''' </summary>
    ''' <remarks>Fordert den Benutzer auf ein Passwort einzugeben, falls dass er nicht berechtigt ist das Produkt zu löschen.</remarks>
    Private Sub LoescheLetztesProdukt()
        ' Users ranked "Chef", or any user while User_Storno is on, delete directly. Everyone else
        ' needs GetAdminRights to succeed first; if it fails, nothing is deleted.
        If (Eingeloggter_Benutzer.BenutzerRang <> "Chef") And (My.Settings.User_Storno = False) Then
            If GetAdminRights(Me, GlobalDbConnection, True) Then
                DelLast()
            End If
        Else
            DelLast()
        End If
    End Sub
    ''' <summary>
    ''' Löscht alle markierten Produkte
    ''' </summary>
    Private Sub DelSelected()
        ' Selected list items are the same Produkt objects held in currentRechnung.Products, so
        ' Remove finds them by reference.
        For Each item As Produkt In ListViewRechnung.SelectedItems
            currentRechnung.Products.Remove(item)
        Next

        AktualisiereRechnung()
        bc.updateBill(currentRechnung.RID, currentRechnung)
    End Sub
    ''' <summary>
    ''' Löscht alle markierten Produkte.
    ''' </summary>
    ''' <remarks>Fordert den Benutzer auf ein Passwort einzugeben, falls dass er nicht berechtigt ist das Produkt zu löschen.</remarks>
    Private Sub LoescheMarkierteProdukte()
        ' With nothing selected, the user only sees a warning and no rights check takes place.
        If ListViewRechnung.SelectedItems.Count <> 0 Then
            If (Eingeloggter_Benutzer.BenutzerRang <> "Chef") And (My.Settings.User_Storno = False) Then
                If GetAdminRights(Me, GlobalDbConnection, True) Then
                    DelSelected()
                End If
            Else
                DelSelected()
            End If
        Else
            System.Windows.MessageBox.Show("Es sind keine Produkte markiert.", "Ungültige Auswahl", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
        End If
    End Sub
    ''' <summary>
    ''' Löscht alle Produkte.
    ''' </summary>
    Private Sub DelAll()
        currentRechnung.Products.Clear()
        AktualisiereRechnung()
        bc.updateBill(currentRechnung.RID, currentRechnung)
    End Sub
    ''' <summary>
    ''' Löscht alle Produkte.
    ''' </summary>
    ''' <remarks>Fordert den Benutzer auf ein Passwort einzugeben, falls dass er nicht berechtigt ist das Produkt zu löschen.</remarks>
    Private Sub LoescheAlleProdukte()
        ' Uses the same rank and User_Storno rule as the other two delete paths, before the whole
        ' bill is cleared.
        If (Eingeloggter_Benutzer.BenutzerRang <> "Chef") And (My.Settings.User_Storno = False) Then
            If GetAdminRights(Me, GlobalDbConnection, True) Then
                DelAll()
            End If
        Else
            DelAll()
        End If
    End Sub
    ''' <summary>
    ''' Ruft den aktuellen Preis der Rechnung ab.
    ''' </summary>
    ''' <returns>Gibt den aktuellen Preis der Rechnung zurück.</returns>
    Public Function GetCurrentPrice() As Double
        ' Sums the stored OverAllPrice values without recomputing them, so they must be up to
        ' date. AktualisierePreis refreshes them before calling this. Returns 0 when there is no
        ' bill.
        Dim total As Double = 0
        If currentRechnung IsNot Nothing Then
            For Each prod As Produkt In currentRechnung.Products
                total += prod.OverAllPrice
            Next
        End If

        Return total
    End Function
    ''' <summary>
    ''' Aktualisiert den Preisverlauf mit allen Listitems.
    ''' </summary>
    Public Sub AktualisierePreis()
        Dim products = 0
        Dim elements = 0
        Dim productlist As New List(Of String)

        If currentRechnung IsNot Nothing Then
            For Each item As Produkt In currentRechnung.Products
                ' products counts distinct IDs, so two separate lines of one product count once.
                If Not productlist.Contains(item.ID) Then
                    products += 1

                    productlist.Add(item.ID)
                End If
                ' Whole amounts add their value and fractional amounts count as one element.
                ' Example: Amount 3 and Amount 0.5 give 4 elements.
                If CInt(item.Amount) = item.Amount Then
                    elements += CInt(item.Amount)
                Else
                    elements += 1
                End If
            Next
        End If

        lbl_Products.Text = products.ToString
        lbl_Elements.Text = elements.ToString

        If currentRechnung IsNot Nothing Then
            ' Line totals are recomputed here, before GetCurrentPrice reads them for the price
            ' label.
            For Each prod As Produkt In currentRechnung.Products
                prod.OverAllPrice = prod.Preis * prod.Amount
            Next
        End If
        lbl_Price.Text = "Preis: " & FormatBetrag(GetCurrentPrice()) & " " & My.Settings.Waehrung
    End Sub
    ''' <summary>
    ''' Updatet die Rechnung und alle Tabs.
    ''' </summary>
    Public Sub AktualisiereRechnung()
        AktualisierePreis()

        ' The header offers the opposite of the current ClearAfterPay setting. Without a bill it
        ' reads as if clearing were on.
        If currentRechnung IsNot Nothing AndAlso Not currentRechnung.ClearAfterPay Then
            buttonWarenkorbBeimBezahlenLeeren.Header = "Warenkorb beim Bezahlen leeren"
        Else
            buttonWarenkorbBeimBezahlenLeeren.Header = "Warenkorb beim Bezahlen nicht leeren"
        End If

        If currentRechnung IsNot Nothing Then
            GroupBox_Rechnung.Header = currentRechnung.RID
        End If

        ' Items.Refresh is needed because changing a line's fields does not by itself redraw the
        ' rows.
        ListViewRechnung.Items.Refresh()
        AktualisiereKundenmonitor(False)
        AktualisiereRechnungsuebersicht()
    End Sub
    ''' <summary>
    ''' Aktualisiert die Rechnungsübersicht - wird aufgerufen, wenn eine Rechnung verändert oder geändert wurde.
    ''' </summary>
    Private Sub AktualisiereRechnungsuebersicht()
        ' Rebuilt from scratch on every call. Each listed bill is fetched again by RID so its full
        ' product lines are used.
        RechnungsuebersichtItems.Clear()

        For Each item As Rechnung In bc.getBills("")
            Dim b As Rechnung = bc.getBill(item.RID)
            If b IsNot Nothing Then
                For Each i As Produkt In b.Products
                    ' Only lines that are not Erledigt and whose ID ru does not reject appear. The
                    ' price column shows the unit price followed by the line total in parentheses.
                    If Not ru.IsProductForbidden(i.ID) AndAlso Not i.Erledigt Then
                        RechnungsuebersichtItems.Add(New RechnungsuebersichtItem(i.ID, i.Name, FormatBetrag(i.Preis) & " (" & FormatBetrag(i.OverAllPrice) & ")", i.Beschr, i.Lager, i.MwSt, i.Bild, item.RID, i.Amount.ToString))
                    End If
                Next
            End If
        Next

        ru.Aktualisiere()

    End Sub
    ''' <summary>
    ''' Sendet die akutelle Rechnung über Netzwerk.
    ''' </summary>
    Private Sub SendBillOverNetwork()
        ' Uses a new BillControl on the global connection rather than the bc member, writing the
        ' main instance's current bill under its RID.
        Dim bcc As New BillControl(GlobalDbConnection)
        bcc.updateBill(GlobalModule.MainInstance.currentRechnung.RID, GlobalModule.MainInstance.currentRechnung)
    End Sub
    Private Sub Event_CheckboxInBillChanged()
        ' The bill is written first, so the overview, which reloads bills by RID, sees the changed
        ' checkbox state.
        SendBillOverNetwork()
        AktualisiereRechnungsuebersicht()
    End Sub
    Private last_Point As New System.Windows.Point
    Private last_Size As New System.Windows.Size
    Private locked As Boolean = False
    Private tischuebersicht_mode As Integer = 0
    Private nStartPos As New System.Windows.Point
    Private nDragPos As New System.Windows.Point
    Private move As Boolean = False
    Private tlayer As Integer = 0
    Friend additionalText As String = ""
    Friend additionalText_original As String = ""
    Private schnellzugriff_mode As Integer = 0
    Private layer As Integer = 0
    Private Sub Reset(Optional ByVal hardcore As Boolean = False)
        ' Only the input box is cleared; the bill and the modes stay as they are.
        TextBox_Eingabe.Text = ""
    End Sub
    Private Sub Einkaufen(ByVal command As String)
#Region "Commands"
        Dim pc As New ProductControl(GlobalDbConnection)
        ' Exact two-digit codes are checked before any prefix rule: 00 pays, 01 deletes the last
        ' line, 02 deletes all lines, 03 deletes the selected lines.
        If command = "00" Then
            Bezahlen(True)
            Exit Sub
        End If
        If command = "01" Then
            LoescheLetztesProdukt()
            Exit Sub
        End If
        If command = "02" Then
            LoescheAlleProdukte()
            Exit Sub
        End If
        If command = "03" Then
            LoescheMarkierteProdukte()
            Exit Sub
        End If
        If command = "registration" Then
            Dim reg As New RegConfigNew()
            reg.Show()
            Exit Sub
        End If
        If command.StartsWith("+") Then
            Dim amount As Double = 0
            Dim be As New ManualEdit(GlobalDbConnection)
            be.Owner = Me
            ' Text after the sign that parses as a number prefills the dialog's price. Otherwise
            ' the dialog opens with its own default. "+" and "-" differ only in the flag passed to
            ' DoShowDialog.
            If Double.TryParse(command.Substring(1, command.Length - 1), amount) Then
                be.DUD_Price.Value = amount
            End If
            If be.DoShowDialog(True) Then
                setTipColorBack = False
                GreenTipAnim.Begin()
            Else
                setTipColorBack = False
                RedTipAnim.Begin()
            End If
            Exit Sub
        End If
        If command.StartsWith("-") Then
            Dim amount As Double = 0
            Dim be As New ManualEdit(GlobalDbConnection)
            be.Owner = Me
            If Double.TryParse(command.Substring(1, command.Length - 1), amount) Then
                be.DUD_Price.Value = amount
            End If
            If be.DoShowDialog(False) Then
                setTipColorBack = False
                GreenTipAnim.Begin()
            Else
                setTipColorBack = False
                RedTipAnim.Begin()
            End If
            Exit Sub
        End If

        ' "/" followed by a number adds a percentage discount. Text after the slash that does not
        ' parse ends the command silently, with neither animation.
        If command.StartsWith("/") Then
            Dim percent As Double = 0
            If Double.TryParse(command.Substring(1, command.Length - 1), percent) Then
                Dim discountTitle As String = GlobalModule.Show_AdvancedInputBox("Bitte geben Sie eine Bezeichnung für den prozentualen Preisnachlass ein.", My.Settings.ProzRabBez)
                If discountTitle <> "" Then
                    ' The discount is a negative amount rounded to two places from the current
                    ' total. Example: total 40 with "/10" gives -4. Its ID is "/" plus the current
                    ' date and time.
                    Dim amount As Double = -Math.Round(GetCurrentPrice() * percent / 100, 2)
                    Dim item_added As Produkt = New Produkt("/" & GetDateTime(DateFormat.DateAndTime), discountTitle, amount, " ", "0", " ", "Images\Other\rab.png", True, amount)

                    ' The discount line is added directly rather than through AddToRechnung, so it
                    ' is never merged with another line and is not put into newAddedProducts. It
                    ' starts as Erledigt.
                    currentRechnung.Products.Add(item_added)
                    AktualisiereRechnung()
                    ListViewRechnung.ScrollIntoView(item_added)

                    bc.updateBill(currentRechnung.RID, currentRechnung)
                    setTipColorBack = False
                    GreenTipAnim.Begin()
                Else
                    setTipColorBack = False
                    RedTipAnim.Begin()
                End If
            End If
            Exit Sub
        End If
#End Region

#Region "Product Add mit rotem Warnfenster"
        ' "ID*amount" and "amount*ID" are both accepted. Example: "5*COLA" first looks up "5";
        ' when that fails, the parts swap, so COLA is the product and 5 the amount.
        If command.Contains("*") Then ' Eingabe der Produktanzahl.
            Dim amountitem As String = command.Split("*"c)(0)
            Dim amount As String = command.Split("*"c)(1)
            Dim additem As Produkt = pc.getProduct(amountitem)
            If additem Is Nothing Then
                amountitem = command.Split("*"c)(1)
                amount = command.Split("*"c)(0)
            End If
            additem = pc.getProduct(amountitem)
            If additem IsNot Nothing Then
                ' A description starting with "!" makes a Warning dialog appear. Anything but an
                ' explicit True result cancels the addition without any animation.
                If additem.Beschr.StartsWith("!") Then
                    Dim w As Warning = New Warning(additem)
                    w.Owner = Me
                    If True <> w.ShowDialog() Then
                        Exit Sub
                    End If

                End If
                Dim double_amount As Double = 0
                If Double.TryParse(amount, double_amount) Then
                    ListViewRechnung.ScrollIntoView(AddToRechnung(currentRechnung, additem, double_amount, , True))
                End If

                setTipColorBack = False
                GreenTipAnim.Begin()

            Else
                setTipColorBack = False
                RedTipAnim.Begin()
            End If

            Exit Sub
        End If

        ' With no command matched, the whole input is treated as a product ID. An unknown ID plays
        ' the red animation.
        Dim item As Produkt = pc.getProduct(command)

        If item IsNot Nothing Then
            If item.Beschr.StartsWith("!") Then
                Dim w As Warning = New Warning(item)
                w.Owner = Me
                If True <> w.ShowDialog() Then
                    Exit Sub
                End If

            End If
            Dim aditem As Produkt
            ' Holding Shift forces a new bill line; otherwise a matching open line is increased by
            ' one.
            If My.Computer.Keyboard.ShiftKeyDown Then
                aditem = AddToRechnung(currentRechnung, item, 1, True, True)
            Else
                aditem = AddToRechnung(currentRechnung, item, 1, False, True)
            End If

            ListViewRechnung.ScrollIntoView(aditem)

            setTipColorBack = False
            GreenTipAnim.Begin()

        Else
            setTipColorBack = False
            RedTipAnim.Begin()
        End If
#End Region

    End Sub
    ''' <summary>
    ''' Fügt der Statistik einen eingekauften Gegenstand hinzu.
    ''' </summary>
    ''' <param name="additem">Der eingekaufte Gegenstand.</param>
    ''' <param name="amount">Die Anzahl des eingekauften Gegenstands.</param>
    ''' <param name="User">Der Benutzer, der den Gegenstand verkauft.</param>
    ''' <param name="method">Die Bezahlmethode, woher das Geld stammt.</param>
    Private Sub AddToStatistics(ByVal additem As Produkt, ByVal amount As Double, ByVal User As String, ByVal method As Bezahlmethode)
        Dim methodText As String = ""
        ' Methods other than these three are stored with an empty method text.
        If method = Bezahlmethode.Bar Then
            methodText = "Bar"
        ElseIf method = Bezahlmethode.Unbar Then
            methodText = "Unbar"
        ElseIf method = Bezahlmethode.Online Then
            methodText = "Online"
        End If
        Dim date_time As String = GetDateTime(DateFormat.DateOnly)

        ' Statistics are keyed by date, product, user and method. Only when all four match is the
        ' amount added to the existing entry; any difference adds a new VerkauftesProdukt.
        If ExistsDateOnStatistics(date_time) Then
            If ExistsProductOnDateStatistics(date_time, additem.ID) Then
                If ExistsUserOnDateStatistics(date_time, additem.ID, User) Then
                    If ExistsMethodOnDateStatistics(date_time, additem.ID, User, method) Then
                        Dim verkauft As VerkauftesProdukt = GetProductOnDateStatistics(date_time, additem.ID, User, method, additem.Preis, additem.EKPreis)
                        verkauft.amount += amount
                    Else
                        Dim verkauft As New VerkauftesProdukt(additem.ID, additem.Name, additem.Preis, amount, date_time, User, additem.EKPreis, methodText, additem.MwSt, "")
                        Verkaufslist.Add(verkauft)
                    End If
                Else
                    Dim verkauft As New VerkauftesProdukt(additem.ID, additem.Name, additem.Preis, amount, date_time, User, additem.EKPreis, methodText, additem.MwSt, "")
                    Verkaufslist.Add(verkauft)
                End If
            Else
                Dim verkauft As New VerkauftesProdukt(additem.ID, additem.Name, additem.Preis, amount, date_time, User, additem.EKPreis, methodText, additem.MwSt, "")
                Verkaufslist.Add(verkauft)
            End If
        Else
            Dim verkauft As New VerkauftesProdukt(additem.ID, additem.Name, additem.Preis, amount, date_time, User, additem.EKPreis, methodText, additem.MwSt, "")
            Verkaufslist.Add(verkauft)
        End If

        ' GesamtVerkauf keeps one running entry per product ID, whatever the date, user or method,
        ' and only its Amount is summed.
        If ExistsProductInRechnung(additem.ID, GesamtVerkauf) Then
            Dim item As Produkt = GetProductInRechnung(additem.ID, GesamtVerkauf)

            item.Amount += amount
        Else
            Dim item As New Produkt(additem.ID, additem.Name, additem.Preis, additem.Beschr, additem.Lager, additem.MwSt, additem.Bild, False, additem.EKPreis)
            item.Amount = amount

            GesamtVerkauf.Add(item)
        End If

        ' The statistics window is refreshed only while it exists and is not closed, so sales
        ' recorded while it is closed show up when it is next filled.
        If Not stat Is Nothing AndAlso Not stat.window_closed Then
            stat.ListView_Stat.Items.Refresh()
            stat.ListView_Gesamt.Items.Refresh()

            stat.RefreshComboBoxes()
            stat.RefreshOverAllStatChart()
        End If

    End Sub
    Private Sub buttonMarkErledigt_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles buttonMarkErledigt2.Click, buttonMarkErledigt.Click
        For Each item As Produkt In ListViewRechnung.SelectedItems
            ' The bill's lines are changed via IndexOf, since each selected item is the same
            ' object as a line in the bill.
            currentRechnung.Products(currentRechnung.Products.IndexOf(item)).Erledigt = True
        Next

        bc.updateBill(currentRechnung.RID, currentRechnung)
        ' The overview excludes Erledigt lines, so marked lines drop out of it. Prices are not
        ' touched, so AktualisiereRechnung is not needed here.
        AktualisiereRechnungsuebersicht()
        ListViewRechnung.Items.Refresh()

    End Sub
    Private Sub buttonMarkAusstehend_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles buttonMarkAusstehend.Click, buttonMarkAusstehend2.Click
        For Each item As Produkt In ListViewRechnung.SelectedItems
            currentRechnung.Products(currentRechnung.Products.IndexOf(item)).Erledigt = False
        Next
        bc.updateBill(currentRechnung.RID, currentRechnung)
        AktualisiereRechnungsuebersicht()
        ListViewRechnung.Items.Refresh()

    End Sub

    Private Sub chk_Products_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles chk_Products.Checked
        ' The checkbox applies to every line of the bill, not just the selected ones.
        For Each item As Produkt In currentRechnung.Products
            item.Erledigt = True
        Next
        bc.updateBill(currentRechnung.RID, currentRechnung)
        AktualisiereRechnungsuebersicht()
        ListViewRechnung.Items.Refresh()
    End Sub

    Private Sub chk_Products_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles chk_Products.Unchecked
        For Each item As Produkt In currentRechnung.Products
            item.Erledigt = False
        Next
        bc.updateBill(currentRechnung.RID, currentRechnung)
        AktualisiereRechnungsuebersicht()
        ListViewRechnung.Items.Refresh()
    End Sub


    Private Sub buttonSplit_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles buttonSplit2.Click, buttonSplit.Click
        ' The split dialog only opens when at least one line is selected.
        If ListViewRechnung.SelectedItems.Count <> 0 Then
            Dim sci As New SelectCopyItems(GlobalDbConnection)
            sci.Owner = Me
            If sci.ShowDialog = True Then
                ' Moved lines are gone from the current bill: its sums and the screens follow.
                AktualisiereRechnung()
            End If
        Else
            System.Windows.MessageBox.Show("Bitte markieren Sie mindestens 1 Element.", "Keine Elemente ausgewählt", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
        End If
    End Sub

    Private Sub buttonBezahlen_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles buttonBezahlen.Click
        ' Behaves the same as typing the command 00.
        Bezahlen(True)
    End Sub

End Class
