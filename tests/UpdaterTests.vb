Imports System.IO
Imports System.Windows.Forms
Imports SDM6000Upd
Imports Xunit

' 001, the updater, through its form against the device stand-ins.
Public Class UpdaterTests

    ''' <summary>
    ''' The name goes straight into the text box, so the file need not exist.
    ''' </summary>
    Private Shared Function OpenForm(ByVal port As String, ByVal fileName As String) As frmMain
        Dim frm As New frmMain()
        frm.Show()
        If port <> "" Then PickPort(frm.cmbCOM, port)
        frm.txtFileName.Text = fileName
        Return frm
    End Function

    ' Starts an update and answers its boxes; returns the status label and the boxes' texts.
    Private Shared Function RunStart(ByVal port As String, ByVal fileName As String, _
        ByVal ParamArray answers() As String) As String
        ' The result joins the status and each box's text with "|", so "No COM port.|" means that
        ' status and no box.
        Using frm As frmMain = OpenForm(port, fileName), answerer As New Answerer(answers)
            frm.btnStart.PerformClick()
            Return frm.lblStatus.Text & "|" & String.Join("|", answerer.Texts)
        End Using
    End Function

    Private Shared Function NewBin(ByVal size As Integer) As String
        Dim data(size - 1) As Byte
        ' Random bytes make it unlikely that flash already held them, so a match shows a write;
        ' each call overwrites the same fw.bin.
        Call New Random().NextBytes(data)
        Dim fileName As String = Path.Combine(DEV_DIR, "fw.bin")
        File.WriteAllBytes(fileName, data)
        Return fileName
    End Function

    ' A second click on Start while the update runs does nothing.
    <Fact>
    Public Sub UpdateWritesFileAtBankThatPage0080Picks()
        Dim fileName As String = NewBin(1000)
        ' &H8000 is where page &H80 starts (&H80 × 256), and its byte picks the bank.
        Dim bankByte As Byte = ReadFlash(&H8000, 1)(0)
        Dim clickedAgain As Boolean = False

        Using frm As frmMain = OpenForm(PORT_DEVICE, fileName), answerer As New Answerer("OK", "OK"), _
            tmrClick As New Timer With {.Interval = 50}
            AddHandler tmrClick.Tick, _
                Sub()
                    ' This fires once, during the page writes, to click Start again; the exact two
                    ' box texts below show that no second update began.
                    If frm.lblStatus.Text.StartsWith("Write page") And Not clickedAgain Then
                        clickedAgain = True
                        frm.btnStart.PerformClick()
                    End If
                End Sub
            tmrClick.Start()
            frm.btnStart.PerformClick()
            Assert.True(clickedAgain)
            Assert.Equal({"Current Version=10100" & vbCrLf & "Update?", _
                "Update has been completed. Please turn on the power of equipment again."}, answerer.Texts)
            Assert.Equal("Write page 100%", frm.lblStatus.Text)
        End Using
        ' An FF at &H8000 sends the file to &H280000, and any other value sends it to &H100000.
        Dim address As Integer = If(bankByte = &HFF, &H280000, &H100000)
        Assert.Equal(File.ReadAllBytes(fileName), ReadFlash(address, 1000))
        ' The marker flips: FF becomes 0 and anything else FF, so each run uses the other bank.
        Assert.Equal(If(bankByte = &HFF, 0, &HFF), CInt(ReadFlash(&H8000, 1)(0)))
    End Sub

    <Fact>
    Public Sub StartRefusesWhatItCannotUse()
        Dim fileName As String = NewBin(10)
        ' Each refusal sets only the status and opens no box.
        Assert.Equal("No COM port.|", RunStart("", fileName))
        Assert.Equal("File can't read.|", RunStart(PORT_DEVICE, Path.Combine(DEV_DIR, "none.bin")))
        Assert.Equal("Old version.|", RunStart(PORT_OLD, fileName))
        Assert.Equal("Comm fail (RCR).|", RunStart(PORT_MUTE, fileName))
        ' For the pulled-out port the status stays empty and exactly one box, whatever its text,
        ' reports the failure.
        Assert.Matches("^\|[^|]+$", RunStart(PORT_GONE, fileName))
    End Sub

    ' The first sector lies outside this device's flash: its erase is refused every time.
    <Fact>
    Public Sub UpdateStopsWhenSectorKeepsFailingErase()
        Assert.Equal("Comm fail (ELC).|Current Version=10100" & vbCrLf & "Update?", _
            RunStart(PORT_SMALL, NewBin(10), "OK"))
    End Sub

    <Fact>
    Public Sub CancelAtConfirmationWritesNothing()
        Dim fileName As String = NewBin(10)
        Dim before As Integer = DeviceLog().Length

        Assert.Equal("User cancel.|Current Version=10100" & vbCrLf & "Update?", _
            RunStart(PORT_DEVICE, fileName, "Cancel"))
        ' No page was read, erased or written.
        Assert.DoesNotContain("EL,", DeviceLog().Substring(before))
    End Sub

    ' The dialog opens on the box's folder: a bare name typed in it is taken from there.
    <Fact>
    Public Sub BrowseOpensOnFolderOfBoxAndFillsBox()
        Dim fileName As String = NewBin(10)
        ' old.bin only gives the dialog its folder.
        Using frm As frmMain = OpenForm("", Path.Combine(DEV_DIR, "old.bin"))
            Dim tmrAnswer As New Timer With {.Interval = 200}
            AddHandler tmrAnswer.Tick, _
                Sub()
                    For Each dlg As Form In Application.OpenForms
                        If dlg IsNot frm Then
                            ' The timer stops first so that the dialog is answered once; any form
                            ' but the main one is taken as the dialog.
                            tmrAnswer.Stop()
                            TypeFileName(dlg, "fw.bin")
                            Answerer.ClickButton(dlg, "Open")
                            Exit For
                        End If
                    Next
                End Sub
            tmrAnswer.Start()
            frm.btnBrowse.PerformClick()
            tmrAnswer.Dispose()
            ' The bare name comes back as the full path in DEV_DIR.
            Assert.Equal(fileName, frm.txtFileName.Text)
        End Using
    End Sub

    ' The file name box is the dialog's editable combo box.
    Private Shared Sub TypeFileName(ByVal dlg As Control, ByVal name As String)
        ' Only direct children are searched, and every editable combo box among them gets the
        ' name.
        For Each ctl As Control In dlg.Controls
            Dim cmb As ComboBox = TryCast(ctl, ComboBox)
            If cmb IsNot Nothing AndAlso cmb.DropDownStyle = ComboBoxStyle.DropDown Then
                cmb.Text = name
            End If
        Next
    End Sub

End Class
