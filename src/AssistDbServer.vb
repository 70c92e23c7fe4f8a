Imports System.Data.Odbc

''' <summary>
''' What the wizards AssistImportDbServer and AssistExportDbServer do: copy the products,
''' customers, tickets and vouchers between the local lists and the database server, through the
''' data classes with an open connection.
''' </summary>
Public Module AssistDbServer
    ''' <summary>
    ''' Adds the local entries to the server. An entry whose number the server already holds stays
    ''' there as it is.
    ''' </summary>
    Public Sub ImportToDbServer(DbConnection As OdbcConnection)
        ProductDatabase.ForEach(AddressOf New ProductControl(DbConnection).insertProduct)
        CustomerDatabase.ForEach(AddressOf New CustomerControl(DbConnection).insertCustomer)
        TicketDatabase.ForEach(AddressOf New TicketControl(DbConnection).insertTicket)
        VoucherDatabase.ForEach(AddressOf New VoucherControl(DbConnection).insertVoucher)
    End Sub

    ''' <summary>
    ''' Replaces the entries of the local lists with the server's. The lists stay the same objects,
    ''' so windows that show them keep showing them.
    ''' </summary>
    Public Sub ExportFromDbServer(DbConnection As OdbcConnection)
        ReplaceEntries(ProductDatabase, New ProductControl(DbConnection).getProducts(""))
        ReplaceEntries(CustomerDatabase, New CustomerControl(DbConnection).getCustomers(""))
        ReplaceEntries(TicketDatabase, New TicketControl(DbConnection).getTickets(""))
        ReplaceEntries(VoucherDatabase, New VoucherControl(DbConnection).getVouchers(""))
    End Sub

    Private Sub ReplaceEntries(Of T)(list As List(Of T), entries As List(Of T))
        list.Clear()
        list.AddRange(entries)
    End Sub
End Module
