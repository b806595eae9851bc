''' <summary>
''' Builds and checks serial frames. STX, ETX, EOT and NAK mark the parts of a frame. CalcSum gives
''' the negated sum of character codes masked to one byte, so codes totalling 0x105 give 0xFB.
''' CheckSum recomputes that sum up to and including ETX and compares it with the two hex digits
''' after ETX. GetCmdData drops the first 10 and last 4 characters, and returns empty for 14 or
''' fewer.
''' </summary>
Module Module1

    Public Const STX As Char = ChrW(2)
    Public Const ETX As Char = ChrW(3)
    Public Const EOT As Char = ChrW(4)
    Public Const NAK As Char = ChrW(&H15)

    Public Function CalcSum(ByRef strCmd As String) As Integer
        Dim sum As Integer = 0
        For idx As Integer = 0 To strCmd.Length - 1
            sum -= Asc(strCmd.Chars(idx))
        Next
        sum = sum And 255

        Return sum
    End Function

    Public Function CheckSum(ByRef strCmd As String) As Boolean
        Dim ret As Boolean = False
        Dim sum As Integer = 0
        For idx As Integer = 0 To strCmd.Length - 1
            sum -= Asc(strCmd.Chars(idx))
            If strCmd.Chars(idx) = ETX Then
                If idx + 4 > strCmd.Length Then
                    Exit For
                End If
                sum = sum And 255
                If sum = Val("&H" & strCmd.Substring(idx + 1, 2)) Then
                    ret = True
                End If
                Exit For
            End If
        Next
        Return ret
    End Function

    Public Function GetCmdData(ByRef strCmd As String) As String
        If strCmd.Length <= 14 Then Return ""
        Return strCmd.Substring(10, strCmd.Length - 14)
    End Function

End Module
