''' <summary>The part of the module that works on WPF list boxes of the settings window.</summary>
Partial Public Module LoadAndSaveDatabases
    Public Function ExtractStringsFromListBoxItems(lb As ListBox) As List(Of String)
        Return lb.Items.Cast(Of Object).Select(Function(o) o.ToString).ToList
    End Function

    ''' <summary>Adds every string of l that the list box does not hold yet.</summary>
    Public Sub MergeStringsToListBoxItems(l As List(Of String), lb As ListBox)
        For Each s As String In l
            If Not lb.Items.Contains(s) Then lb.Items.Add(s)
        Next
    End Sub
End Module
