''' <summary>
''' Sends a screen-capture request to a serial device from a small form. The capture button opens
''' the chosen port, confirms the device by an exact identity reply, sends the capture command built
''' from the checkbox and colour list, then polls for completion. SendCommand frames each command
''' and collects the reply, which callers check with CheckSum and GetCmdData, treating a NAK
''' (&amp;H15) payload as failure. The port is opened per operation and closed before returning.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Returns True only when a chunk containing EOT arrives; the joined chunks go to strRecvData,
    ''' which is emptied on timeout, and any runtime error returns False.
    ''' </summary>
    Private Function SendCommand(ByVal cmd As String, ByRef strRecvData As String) As Boolean
        Dim strWrite As String
        Dim sum As String
        Dim bytesAvail As Integer
        Dim bytes() As Byte
        Dim str As String
        Dim eotIdx As Integer
        Dim ret As Boolean

        ret = False
        On Error GoTo ERR_SendCommand

        'Send command
        strWrite = ChrW(2) & "0000" & cmd & ChrW(3)
        ' Prefixing "0" then keeping the last two characters pads to two hex digits: Hex(5) gives
        ' "05", Hex(125) gives "7D".
        sum = "0" & Hex(CalcSum(strWrite))
        sum = sum.Substring(sum.Length - 2)
        strWrite = strWrite & sum & ChrW(4)
        SerialPort1.Write(strWrite)

        'Wait response
        strRecvData = ""
        ' About one second of 10 ms waits with no data ends in a timeout.
        For i As Integer = 0 To 99
            bytesAvail = SerialPort1.BytesToRead
            If bytesAvail > 0 Then
                ReDim bytes(bytesAvail - 1)
                SerialPort1.Read(bytes, 0, bytesAvail)
                str = System.Text.Encoding.GetEncoding( _
                "SHIFT-JIS").GetString(bytes)
                strRecvData = strRecvData & str
                ' Only the latest chunk is searched for EOT.
                eotIdx = InStr(str, ChrW(4))
                If eotIdx > 0 Then
                    ret = True
                    Exit For
                Else
                    ' Resetting the counter restarts the timeout each time data arrives; Next then
                    ' moves it to 1.
                    i = 0 'Continue to read
                End If
            End If

            System.Threading.Thread.Sleep(10)
        Next

        If ret = False Then
            strRecvData = ""
        End If

        Return ret

ERR_SendCommand:

        Return False
    End Function

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cmbSdColor.Items.Add("Normal")
        cmbSdColor.Items.Add("Gray")
        cmbSdColor.Items.Add("Green")
        cmbSdColor.Items.Add("Yellow")
        cmbSdColor.Items.Add("Red")
        ' The list position is sent as the colour number (0 to 4) in the SS,W command.
        cmbSdColor.SelectedIndex = 0
    End Sub

    Private Sub btnSS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSS.Click
        Dim ret As Boolean

        If cmbCOM.Text = "" Then
            MessageBox.Show("No COM port.")
            Exit Sub
        End If

        ret = False
        SerialPort1.PortName = cmbCOM.Text
        ret = CommWrite()
    End Sub

    Private Function CommWrite() As Boolean
        Dim strSend As String
        Dim strRecv As String
        Dim cnt As Integer
        Dim ret As Boolean

        Try
            SerialPort1.Open()
        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        'Screen shot start command
        strSend = "SS,W,"
        If chkEraseTabs.Checked Then
            strSend = strSend & "1"
        Else
            strSend = strSend & "0"
        End If
        ' Gives e.g. "SS,W,1,2" with erase checked and Green selected.
        strSend = strSend & "," & CStr(cmbSdColor.SelectedIndex)

        ret = False

        'Check device is SDM-6000
        strRecv = ""
        If SendCommand("RC,R,", strRecv) = False OrElse _
        CheckSum(strRecv) = False OrElse _
        GetCmdData(strRecv) = ChrW(&H15) Then
            MessageBox.Show("RC fail.")
            GoTo EXIT_CommWrite
        End If
        ' Compares the whole reply frame, header and sum included, against the expected identity.
        If strRecv <> ChrW(2) & "0000RC,R,SDM6000" & ChrW(3) & "52" & ChrW(4) Then
            MessageBox.Show("Not SDM-6000.")
            GoTo EXIT_CommWrite
        End If

        'Screen shot start
        If SendCommand(strSend, strRecv) = False OrElse _
        CheckSum(strRecv) = False OrElse _
        GetCmdData(strRecv) = ChrW(&H15) Then
            MessageBox.Show("SS fail.")
            GoTo EXIT_CommWrite
        End If

        'Screen shot check loop
        btnSS.Enabled = False
        ' Polls up to 40 times, 250 ms apart; an ACK (6) payload means the capture finished, while
        ' a failed or NAK reply ends the loop with False and no message.
        For cnt = 1 To 40
            If SendCommand("SS,C,", strRecv) = False OrElse _
            CheckSum(strRecv) = False OrElse _
            GetCmdData(strRecv) = ChrW(&H15) Then
                Exit For
            End If

            If GetCmdData(strRecv) = ChrW(6) Then
                ret = True

                Exit For
            End If

            System.Threading.Thread.Sleep(250)
        Next
        btnSS.Enabled = True

EXIT_CommWrite:

        ' Every path after a successful Open reaches this close, including the early GoTo exits.
        SerialPort1.Close()

        Return ret
    End Function

    Private Sub cmbCOM_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCOM.DropDown
        Dim ports() As String
        Dim port As String
        Dim i As Integer

        ' The list is rebuilt from the ports present each time it drops down.
        cmbCOM.Items.Clear()
        ports = IO.Ports.SerialPort.GetPortNames()
        For i = 0 To ports.Length - 1
            port = ports(i)
            cmbCOM.Items.Add(port)
        Next

    End Sub

    Private Sub btnDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDefault.Click
        Dim commStr As String

        If cmbCOM.Text = "" Then
            MessageBox.Show("No COM port.")
            Exit Sub
        End If
        SerialPort1.PortName = cmbCOM.Text
        Try
            ' The port is opened before the prompt, so it is closed at the end whether or not OK
            ' is chosen.
            SerialPort1.Open()
        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try

        commStr = ""
        If MessageBox.Show("Default?", "SDM-6000 SS", MessageBoxButtons.OKCancel, _
        MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.OK Then
            If SendCommand("UX,W,", commStr) = False OrElse _
            CheckSum(commStr) = False OrElse _
            GetCmdData(commStr) = ChrW(&H15) Then
                MessageBox.Show("UX fail.")
            Else
                MessageBox.Show("Success.")
            End If
        End If

        SerialPort1.Close()
    End Sub
End Class
