''' <summary>
''' Computes and verifies the one-byte checksum that frames serial commands and replies, and
''' extracts a reply's payload. The sum is the negated total of character codes masked to a byte,
''' carried as two hex digits between ETX and EOT.
''' </summary>
Module Module1

    Public Function CalcSum(ByRef strCmd As String) As Integer
        Dim ret As Integer = 0

        For i As Integer = 0 To strCmd.Length - 1
            ret -= Asc(strCmd.Chars(i))
        Next
        ' Masking turns the negative total into a byte: "AB" gives -131, which becomes 125 (&H7D).
        ret = ret And &HFF

        Return ret
    End Function

    Public Function CheckSum(ByRef strCmd As String) As Boolean
        Dim calcsum As Integer
        Dim validsum As Boolean = False

        calcsum = 0
        For i As Integer = 0 To strCmd.Length - 1
            calcsum -= Asc(strCmd.Chars(i))
            If strCmd.Chars(i) = ChrW(3) Then
                ' The sum counts everything up to and including ETX, and needs two sum digits plus
                ' EOT after it; with fewer, the reply is rejected.
                If i + 4 > strCmd.Length Then
                    'No sum
                    Exit For
                End If
                calcsum = calcsum And &HFF
                If calcsum = Val("&H" & strCmd.Substring(i + 1, 2)) Then
                    validsum = True
                End If
                Exit For
            End If
        Next

        Return validsum
    End Function

    Public Function GetCmdData(ByRef strCmd As String) As String
        'Get cmd data string (Remove STX, HEADER, ETX, SUM and EOT)
        Return strCmd.Substring(10, strCmd.Length - 14)
    End Function

End Module
