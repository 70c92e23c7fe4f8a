''' <summary>
''' Converts an ASCII string once, at construction, into the Code 128 symbol values that Codes
''' returns. These are a start code picked by GetBestStartSet from the first two characters, the
''' codes Code128Code emits for each byte with one byte of lookahead, a weighted modulo-103 checksum
''' and the stop code.
''' </summary>
Public Class Code128Content

    Private mCodeList() As Integer

    Sub New(ByVal AsciiData As String)
        mCodeList = StringToCode128(AsciiData)
    End Sub

    Public ReadOnly Property Codes() As Integer()
        Get
            Return mCodeList
        End Get
    End Property

    Private Function StringToCode128(ByVal AsciiData As String) As Integer()

        ' Characters outside ASCII become '?' bytes in this encoding.
        Dim MyData As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(AsciiData)
        Dim Checksum As Integer
        Dim mReturn As List(Of Integer)

        'CodeSet Wahl
        Dim csa1 As CodeSetAllowed = If(MyData.Length > 0, Code128Code.CodesetAllowedForChar(MyData(0)),
                                               CodeSetAllowed.CodeAB)
        Dim csa2 As CodeSetAllowed = If(MyData.Length > 1, Code128Code.CodesetAllowedForChar(MyData(1)),
                                               CodeSetAllowed.CodeAB)

        ' Missing characters count as CodeAB, so empty or one-character input still gets a start
        ' set.
        Dim cs As CodeSet = Me.GetBestStartSet(csa1, csa2)

        mReturn = New List(Of Integer)(MyData.Length + 3)

        mReturn.Add(Code128Code.StartCodeForCodeSet(cs))
        For i As Integer = 0 To MyData.Length - 1
            Dim thisByte As Integer = MyData(i)
            Dim nextByte As Integer = If(MyData.Length > i + 1, MyData(i + 1), -1)

            ' HIER BERECHNUNG DER NÄCHSTEN Code128 characters. We pass cs by reference.
            mReturn.AddRange(Code128Code.CodesForChar(thisByte, nextByte, cs))
        Next

        ' Example: values 104, 33, 34 give 104 + 1*33 + 2*34 = 205, and 205 Mod 103 = 102.
        Checksum = mReturn(0)
        For i As Integer = 1 To mReturn.Count - 1
            Checksum += i * mReturn(i)
        Next
        mReturn.Add(Checksum Mod 103)
        mReturn.Add(Code128Code.StopCode)


        Return mReturn.ToArray

    End Function


    ''' <summary>
    ''' Scores +1 for each of the two values equal to CodeA and -1 for each equal to CodeB, while
    ''' CodeAB adds nothing. A score of zero or less, e.g. CodeA then CodeB, picks CodeB.
    ''' </summary>
    Private Function GetBestStartSet(ByVal csa1 As CodeSetAllowed, ByVal csa2 As CodeSetAllowed) As CodeSet
        Dim codeAScore As Integer = 0
        codeAScore += If(csa1 = CodeSetAllowed.CodeA, 1, 0)
        codeAScore += If(csa1 = CodeSetAllowed.CodeB, -1, 0)
        codeAScore += If(csa2 = CodeSetAllowed.CodeA, 1, 0)
        codeAScore += If(csa2 = CodeSetAllowed.CodeB, -1, 0)

        If codeAScore <= 0 Then
            Return CodeSet.CodeB
        Else
            Return CodeSet.CodeA
        End If

    End Function
End Class
