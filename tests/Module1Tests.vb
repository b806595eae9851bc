Imports Xunit

' Frame rules of both programs' Module1.
Public Class Module1Tests

    ' The reply that 002 waits for, whole.
    Private Const RCR_REPLY As String = ChrW(2) & "0000RC,R,SDM6000" & ChrW(3) & "52" & ChrW(4)

    ''' <summary>
    ''' 'A' is 65, and -65 masked to its low byte is 191; for "AB", -(65 + 66) = -131 gives 125.
    ''' </summary>
    <Fact>
    Public Sub CalcSumIsNegatedLowByte()
        Assert.Equal(191, SDM6000Upd.Module1.CalcSum("A"))
        Assert.Equal(125, SDM6000SS.Module1.CalcSum("AB"))
    End Sub

    <Fact>
    Public Sub CheckSumTakesGoodSum()
        Assert.True(SDM6000Upd.Module1.CheckSum(RCR_REPLY))
        Assert.True(SDM6000SS.Module1.CheckSum(RCR_REPLY))
    End Sub

    <Fact>
    Public Sub CheckSumRefusesBadSum()
        ' Only the sum changes, by one, so the sum alone causes the refusal.
        Dim frame As String = RCR_REPLY.Replace(ChrW(3) & "52", ChrW(3) & "53")
        Assert.False(SDM6000Upd.Module1.CheckSum(frame))
        Assert.False(SDM6000SS.Module1.CheckSum(frame))
    End Sub

    <Fact>
    Public Sub CheckSumRefusesNoEtx()
        ' These are the same characters without ETX, so the sum digits run on from the model name.
        Dim frame As String = ChrW(2) & "0000RC,R,SDM600052" & ChrW(4)
        Assert.False(SDM6000Upd.Module1.CheckSum(frame))
        Assert.False(SDM6000SS.Module1.CheckSum(frame))
    End Sub

    <Fact>
    Public Sub CheckSumRefusesCutTail()
        ' Without the closing EOT the frame is refused, even though its sum is right.
        Dim frame As String = ChrW(2) & "0000RC,R,SDM6000" & ChrW(3) & "52"
        Assert.False(SDM6000Upd.Module1.CheckSum(frame))
        Assert.False(SDM6000SS.Module1.CheckSum(frame))
    End Sub

    <Fact>
    Public Sub GetCmdDataDropsHeaderAndTail()
        Assert.Equal("SDM6000", SDM6000Upd.Module1.GetCmdData(RCR_REPLY))
        Assert.Equal("SDM6000", SDM6000SS.Module1.GetCmdData(RCR_REPLY))
    End Sub

    <Fact>
    Public Sub GetCmdDataOfShortReplyIsEmpty()
        ' The programs part on empty data: the updater returns an empty string for a reply
        ' carrying none, while the screen-shot tool throws on an empty frame.
        Assert.Equal("", SDM6000Upd.Module1.GetCmdData(ChrW(2) & "0000RC,R," & ChrW(3) & "00" & ChrW(4)))
        Assert.Throws(Of ArgumentOutOfRangeException)( _
            Function() SDM6000SS.Module1.GetCmdData(""))
    End Sub

End Class
