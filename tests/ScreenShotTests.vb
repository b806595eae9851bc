Imports SDM6000SS
Imports Xunit

' 002, the screen-shot tool, through its form against the device stand-ins.
Public Class ScreenShotTests

    ''' <summary>
    ''' Showing the form lets the COM drop-down fill when it opens; an empty port leaves none
    ''' picked.
    ''' </summary>
    Private Shared Function OpenForm(ByVal port As String) As frmMain
        Dim frm As New frmMain()
        frm.Show()
        If port <> "" Then PickPort(frm.cmbCOM, port)
        Return frm
    End Function

    <Fact>
    Public Sub ScreenShotSendsEraseTabsAndColor()
        ' All tests share the log, so only what is printed after this length is checked.
        Dim before As Integer = DeviceLog().Length
        Using frm As frmMain = OpenForm(PORT_DEVICE), answerer As New Answerer()
            frm.chkEraseTabs.Checked = True
            frm.cmbSdColor.SelectedItem = "Green"
            frm.btnSS.PerformClick()
            Assert.Empty(answerer.Texts)
            Assert.True(frm.btnSS.Enabled)
        End Using
        Dim log As String = DeviceLog().Substring(before)
        Assert.Contains("Screen shot: erase tabs 1, color 2", log)
        Assert.EndsWith("< SS,C," & vbLf & "> <ACK>" & vbLf, log)
    End Sub

    <Fact>
    Public Sub ScreenShotRefusesOtherModel()
        Using frm As frmMain = OpenForm(PORT_OTHER), answerer As New Answerer()
            frm.btnSS.PerformClick()
            ' Exactly one box: the model check ends the click.
            Assert.Equal({"Not SDM-6000."}, answerer.Texts)
        End Using
    End Sub

    <Fact>
    Public Sub DefaultResetsOnlyAfterOk()
        Dim before As Integer = DeviceLog().Length
        Using frm As frmMain = OpenForm(PORT_DEVICE), answerer As New Answerer("Cancel")
            frm.btnDefault.PerformClick()
            Assert.Equal({"Default?"}, answerer.Texts)
        End Using
        ' After Cancel the device hears nothing, not even a model query.
        Assert.Equal(before, DeviceLog().Length)

        Using frm As frmMain = OpenForm(PORT_DEVICE), answerer As New Answerer("OK", "OK")
            frm.btnDefault.PerformClick()
            Assert.Equal({"Default?", "Success."}, answerer.Texts)
        End Using
        Assert.Contains("Reset to defaults", DeviceLog().Substring(before))
    End Sub

    <Fact>
    Public Sub BothButtonsNeedComPortThatOpens()
        Using frm As frmMain = OpenForm(""), answerer As New Answerer()
            frm.btnSS.PerformClick()
            frm.btnDefault.PerformClick()
            Assert.Equal({"No COM port.", "No COM port."}, answerer.Texts)
        End Using
        Using frm As frmMain = OpenForm(PORT_GONE), answerer As New Answerer()
            frm.btnSS.PerformClick()
            frm.btnDefault.PerformClick()
            ' PORT_GONE was listed but removed before the clicks, so each button shows one failure
            ' box and Default never asks its question.
            Assert.Equal(2, answerer.Texts.Count)
            Assert.DoesNotContain("Default?", answerer.Texts)
        End Using
    End Sub

End Class
