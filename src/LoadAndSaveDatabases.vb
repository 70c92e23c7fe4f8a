''' <summary>
''' The program's local data: the lists that it works on when there is no database (and that some
''' windows read in either mode), and the files under My.Settings.WorkingDirectory that hold them.
''' </summary>
Public Module LoadAndSaveDatabases
    Public ProductDatabase As New List(Of Produkt)
    Public CustomerDatabase As New List(Of Kunde)
    Public TicketDatabase As New List(Of Ticket)
    Public VoucherDatabase As New List(Of Gutschein)
    Public BenutzerList As New List(Of Benutzer)
    ''' <summary>The open bills.</summary>
    Public Rechnungen As New List(Of Rechnung)
    ''' <summary>The removed bills, restorable through Restore_Rechnung.</summary>
    Public Old_Rechnungen As New List(Of Rechnung)
    ''' <summary>The collective bills (Sammelrechnungen).</summary>
    Public CollectBills As New List(Of Rechnung)
    ''' <summary>The sales per date, product, user and payment method.</summary>
    Public Verkaufslist As New List(Of VerkauftesProdukt)
    ''' <summary>The sales per product over all time.</summary>
    Public GesamtVerkauf As New List(Of Produkt)
    Public SchnellzugriffInfo As New List(Of SchnellzugriffItem)
    Public TischuebersichtInfo As New List(Of TischuebersichtItem)
    Friend _myAppointmentsList As New List(Of Appointment)
    Friend AppointmentID As Integer
    ''' <summary>True once the lists were loaded from the working directory at start.</summary>
    Public DatabasesLoaded As Boolean
End Module
