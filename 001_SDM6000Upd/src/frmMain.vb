' Updates device firmware over a serial port. btnStart_Click checks that a port is chosen and has
' LoadBin read the whole image into binData. It then runs CommSdm6000, which opens the port and
' performs a command handshake with a version check and user confirmation. It reads a flag byte to
' pick one of two flash regions, then erases every sector of that region while writing the image
' page by page through WriteWithVerify. SendCommand frames each command with Module1's checksum
' and polls for the EOT-terminated reply. Finally, the flag page is rewritten so that the next
' update targets the other region.
Imports System.IO

Public Class frmMain

    ''' <summary>
    ''' Sector numbers sent with EL,C are byte address \ 4096, and page numbers sent with EL,W or
    ''' EL,R are byte address \ 256, so 16 pages fall in one sector.
    ''' </summary>
    Private FLASH_SIZE_PAGE As Integer = 256
    Private FLASH_SIZE_SECTOR As Integer = (4096)
    Private MAX_RETRY_CNT As Integer = 3
    Private FLASH_ADDRESS1 As Long = (&H100000)
    Private ROM_SIZE As Long = (&H180000)
    ''' <summary>
    ''' The two regions sit back to back: 0x100000 + 0x180000 = 0x280000, so the first sector is
    ''' 0x0280 here and 0x0100 for FLASH_ADDRESS1.
    ''' </summary>
    Private FLASH_ADDRESS2 As Long = FLASH_ADDRESS1 + ROM_SIZE
    Private FLASH_ADDRESS_BOOTLOADER As Long = (&H2000)
    Private ROM_SIZE_BOOTLOADER As Long = (&H4000)
    ''' <summary>
    ''' In the progress percentage, one sector erase counts as much as five page writes.
    ''' </summary>
    Private SECT_RATE As Integer = (5)

    Private binData() As Byte
    ''' <summary>
    ''' Indices run from 0 to MAX_RETRY_CNT; only the last element is used, as the count of
    ''' consecutive failed sector passes.
    ''' </summary>
    Private retryCnt(MAX_RETRY_CNT) As Integer

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Reads the whole file into binData, or the fixed bootloader path when chkBootLoader is
    ''' ticked; any I/O error jumps to Err1 and returns False.
    ''' </summary>
    Private Function LoadBin() As Boolean
        On Error GoTo Err1

        Dim fs As FileStream
        Dim br As BinaryReader

        Dim FileName As String = txtFileName.Text
        If chkBootLoader.Checked = True Then
            FileName = "D:\bootloader2.bin"
        End If

        fs = New FileStream(FileName, FileMode.Open, FileAccess.Read)
        br = New BinaryReader(fs)

        binData = br.ReadBytes(fs.Length)
        br.Close()
        fs.Close()
        Return True
Err1:
        Return False
    End Function


    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        If cmbCOM.Text = "" Then
            lblStatus.Text = "No COM port."
            Exit Sub
        End If
        If LoadBin() = False Then
            lblStatus.Text = "File can't read."
            Exit Sub
        End If

        lblStatus.Text = ""

        Dim result As Boolean = False
        SerialPort1.PortName = cmbCOM.Text
        btnStart.Enabled = False
        Try
            result = CommSdm6000()
        Catch ex As System.Exception
            SerialPort1.Close()
            MessageBox.Show(ex.Message, "System Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        btnStart.Enabled = True

    End Sub

    ''' <summary>
    ''' Returns True only when a reply containing EOT arrives; the raw reply is left in strRecvData
    ''' for CheckSum and GetCmdData, and is emptied on timeout.
    ''' </summary>
    Private Function SendCommand(ByVal cmd As String, ByRef strRecvData As String) As Boolean
        Dim strSend As String
        Dim BytData() As Byte
        Dim Bytlen As Integer
        Dim result As Integer
        Dim recvdata As String

        Dim ret As Boolean = False

        On Error GoTo Err1

        '送信データ
        strSend = STX & "0000" & cmd & ETX
        ' The checksum covers STX through ETX and is left-padded to two uppercase hex digits, so a
        ' sum of 0x0B is sent as "0B".
        Dim sum As String = "0" & Hex(CalcSum(strSend))
        sum = sum.Substring(sum.Length - 2)
        strSend = strSend & sum & EOT

        SerialPort1.Write(strSend)

        strRecvData = ""
        '受信データ
        For j As Integer = 0 To 99
            Bytlen = SerialPort1.BytesToRead()

            If Bytlen > 0 Then
                ReDim BytData(Bytlen - 1)
                SerialPort1.Read(BytData, 0, Bytlen)
                ' Each chunk is decoded separately with Shift-JIS, and only the newest chunk is
                ' searched for EOT.
                recvdata = System.Text.Encoding.GetEncoding("SHIFT-JIS").GetString(BytData)
                strRecvData &= recvdata
                result = InStr(recvdata, EOT)
                If result > 0 Then
                    ret = True
                    Exit For
                Else
                    ' Receiving a partial chunk restarts the wait, so a slow but steady reply is
                    ' not cut off.
                    j = 0
                End If
            End If
            System.Threading.Thread.Sleep(10)
        Next

        If ret = False Then
            strRecvData = ""
        End If

        Return ret

Err1:
        Return False
    End Function

    Private Function CommSdm6000() As Boolean
        Dim FLASH_ADDRESS As Long
        Dim curRomSize As Long
        Dim flg224Flash As Boolean
        Dim result As Boolean = False

        SerialPort1.Open()

        Dim cmd, res As String

        res = ""
        ' SendCommand returns a Boolean, so comparing it with 0 tests for failure; a NAK as the
        ' whole data part means the device refused the command.
        If SendCommand("RC,R,", res) = 0 Or CheckSum(res) = False Or GetCmdData(res) = NAK Then
            lblStatus.Text = "Comm fail (RCR)."
            SerialPort1.Close()
            Return False
        End If
        If SendCommand("VP,R,", res) = 0 Or CheckSum(res) = False Or GetCmdData(res) = NAK Then
            lblStatus.Text = "Comm fail (VPR)."
            SerialPort1.Close()
            Return False
        End If
        ' These two version strings are rejected outright; no update is attempted on them.
        If GetCmdData(res) = "00045" Or GetCmdData(res) = "50093" Then
            lblStatus.Text = "Old version."
            SerialPort1.Close()
            Return False
        End If
        ' Cancelling leaves through Exit Function, so the function returns the default False.
        If MsgBox("Current Version=" & GetCmdData(res) & vbCrLf & "Update?", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question) <> MsgBoxResult.Ok Then
            lblStatus.Text = "User cancel."
            SerialPort1.Close()
            Exit Function
        End If
        If SendCommand("PC,S,", res) = 0 Or CheckSum(res) = False Then
            lblStatus.Text = "Comm fail (PCS)."
            SerialPort1.Close()
            Return False
        End If
        If SendCommand("EX,S,", res) = 0 Or CheckSum(res) = False Then
            lblStatus.Text = "Comm fail (EXS)."
            SerialPort1.Close()
            Return False
        End If
        Call System.Threading.Thread.Sleep(300)

        ' The length field is the port name length plus 2 for the brackets, so COM3 yields
        ' "S01001006[COM3]".
        cmd = "EX,W,B0,S0100100" & Len(SerialPort1.PortName) + 2 & "[" & SerialPort1.PortName & "],S12409609FW Update"
        If SendCommand(cmd, res) = 0 Or CheckSum(res) = False Then
            lblStatus.Text = "Comm fail (EXW)."
            SerialPort1.Close()
            Return False
        End If

        ' Page 0x0080 holds the region flag that the final step of this function writes.
        If SendCommand("EL,R,0080", res) = 0 Or CheckSum(res) = False Or GetCmdData(res) = "0080," & NAK Then
            lblStatus.Text = "Comm fail (ELR)."
            SerialPort1.Close()
            Return False
        End If
        cmd = GetCmdData(res)
        ' Characters 0 to 4 of the data are "0080,", so this takes the two hex digits of the
        ' page's first byte.
        cmd = cmd.Substring(5, 2)
        ' FF selects the upper region and anything else selects the lower one; the final step
        ' writes 00 after an upper-region update and FF after a lower one, so the target
        ' alternates.
        If cmd = "FF" Then
            flg224Flash = True
            FLASH_ADDRESS = FLASH_ADDRESS2
            curRomSize = ROM_SIZE
        Else
            flg224Flash = False
            FLASH_ADDRESS = FLASH_ADDRESS1
            curRomSize = ROM_SIZE
        End If

        ' The bootloader option overrides both the address and the size chosen from the flag.
        If chkBootLoader.Checked = True Then
            FLASH_ADDRESS = FLASH_ADDRESS_BOOTLOADER
            curRomSize = ROM_SIZE_BOOTLOADER
        End If


        ' Both counts round up: the 0x180000 region gives 384 sectors, the bootloader gives 4, and
        ' a 1000-byte image gives 4 pages.
        Dim cntClear As Integer = (curRomSize + FLASH_SIZE_SECTOR - 1) \ FLASH_SIZE_SECTOR
        Dim cntWrite As Integer = (binData.Length + FLASH_SIZE_PAGE - 1) \ FLASH_SIZE_PAGE

        result = True

        Dim retryClear, retryWrite, cntTotal, cntTotalPrev As Integer
        retryClear = 0
        retryWrite = 0
        cntTotal = 0
        cntTotalPrev = 0
        retryCnt(MAX_RETRY_CNT) = 0

        Dim strStat As String = ""
        ' Each pass erases one sector, then writes up to 16 pages (4096 \ 256) into it. If the
        ' erase or any page fails, the same sector is erased and refilled from its first page,
        ' because retryClear and retryWrite only advance on success. After MAX_RETRY_CNT failures
        ' in a row the update stops.
        While (True)
            ' The total is 384 × 5 plus the page count; Integer division with "/" yields a Double
            ' that is rounded back into percent.
            Dim percent As Integer = (cntTotal * 100) / (cntClear * SECT_RATE + cntWrite)
            If cntTotalPrev <> percent Then
                cntTotalPrev = percent
            End If

            lblStatus.Text = "Write page " & percent & "%"

            ' The loop ends once every sector of the region has been erased, including sectors
            ' past the end of the image, which get no writes.
            If retryClear = cntClear Then
                Exit While
            End If
            result = True
            Dim prevIdxW As Integer = retryWrite

            My.Application.DoEvents()

            ' The sector number is the region's base sector plus the pass number, padded to four
            ' hex digits.
            Dim strAddrClear As String = Hex(FLASH_ADDRESS \ FLASH_SIZE_SECTOR + retryClear).PadLeft(4, "0"c)
            If SendCommand("EL,C," & strAddrClear, res) = 0 Or CheckSum(res) = False Or GetCmdData(res) = strAddrClear & "," & NAK Then
                lblStatus.Text = "Comm fail (ELC)."
                retryCnt(MAX_RETRY_CNT) = retryCnt(MAX_RETRY_CNT) + 1
                result = False
            Else
                ' After the last page has been written, further passes only erase.
                If (prevIdxW < cntWrite) Then
                    Dim idx2 As Integer
                    For idx2 = 0 To FLASH_SIZE_SECTOR \ FLASH_SIZE_PAGE - 1
                        My.Application.DoEvents()
                        If prevIdxW = cntWrite Then
                            Exit For
                        End If
                        Dim lenWrite As Integer
                        ' Only the final page can be short, for example 1000 − 3 × 256 = 232
                        ' bytes.
                        If prevIdxW = cntWrite - 1 Then
                            lenWrite = binData.Length - prevIdxW * FLASH_SIZE_PAGE
                        Else
                            lenWrite = FLASH_SIZE_PAGE
                        End If

                        ' The "000" prefix followed by the last four characters yields a
                        ' four-digit hex page number.
                        Dim strAddr As String = "000" & Hex(FLASH_ADDRESS \ FLASH_SIZE_PAGE + prevIdxW)
                        strAddr = strAddr.Substring(strAddr.Length - 4, 4)

                        Dim strWrite As String = "EL,W," & strAddr & ","
                        Dim idx As Integer
                        For idx = 0 To lenWrite - 1
                            cmd = "0" & Hex(binData(prevIdxW * FLASH_SIZE_PAGE + idx))
                            cmd = cmd.Substring(cmd.Length - 2, 2)
                            strWrite = strWrite & cmd
                        Next
                        ' Short pages are filled to 256 bytes with FF, the erased value, but only
                        ' lenWrite bytes are verified.
                        If lenWrite < FLASH_SIZE_PAGE Then
                            For idx = lenWrite To FLASH_SIZE_PAGE - 1
                                strWrite = strWrite & "FF"
                            Next
                        End If

                        Dim strRead As String = "EL,R," & strAddr
                        result = WriteWithVerify(strWrite, strRead, strAddr, _
                            lenWrite, prevIdxW, binData, strStat)

                        If result = False Then
                            retryCnt(MAX_RETRY_CNT) = retryCnt(MAX_RETRY_CNT) + 1
                            lblStatus.Text = strStat
                            Exit For
                        End If
                        prevIdxW = prevIdxW + 1
                    Next
                    ' idx2 holds the number of pages written: it is the count at an early Exit
                    ' For, or 16 when the For loop runs to completion.
                    If result Then
                        cntTotal += idx2
                        retryWrite = prevIdxW
                    End If
                End If
            End If

            If result Then
                cntTotal += SECT_RATE
                retryClear = retryClear + 1
                retryCnt(MAX_RETRY_CNT) = 0
            ElseIf retryCnt(MAX_RETRY_CNT) = MAX_RETRY_CNT Then
                Exit While
            End If
        End While


        'JPコード登録
        If result Then
            ' Sector 0x0008 starts at byte 0x8000, the same address as page 0x0080, so this erases
            ' the flag page before it is rewritten.
            Dim strAddrJp As String = "0008"
            If SendCommand("EL,C," & strAddrJp, res) = 0 Or CheckSum(res) = False Or GetCmdData(res) = strAddrJp & "," & NAK Then
                lblStatus.Text = "Comm fail (ELC2)."
                SerialPort1.Close()
                Return False
            End If
            '先頭1byteのみ書き換え
            Dim strAddrJp2 As String = "0080"
            ' Builds one full page: the flag byte followed by 255 FF bytes.
            Dim strWrite As String = "EL,W," & strAddrJp2
            If flg224Flash Then
                strWrite = strWrite & ",00"
            Else
                strWrite = strWrite & ",FF"
            End If
            Dim idx As Integer
            For idx = 1 To FLASH_SIZE_PAGE - 1
                strWrite = strWrite & "FF"
            Next
            If SendCommand(strWrite, res) = 0 Or CheckSum(res) = False Or GetCmdData(res) = strAddrJp2 & "," & NAK Then
                lblStatus.Text = "Comm fail (ELW2)."
                result = False
            Else
                ' The reply to the completion message is not checked.
                SendCommand("EX,W,S12812808Complete", res)
                MsgBox("Update has been completed. Please turn on the power of equipment again.", MsgBoxStyle.Information)
            End If
        End If

        SerialPort1.Close()
        Return result
    End Function

    ''' <summary>
    ''' Sends a page write, reads the same page back and compares readLen bytes with binData. It
    ''' tries up to MAX_RETRY_CNT times, and strErr keeps the last failure message.
    ''' </summary>
    Private Function WriteWithVerify(ByVal strCmd1 As String, ByVal strCmd2 As String, _
        ByVal strAddr As String, ByVal readLen As Integer, ByVal page As Integer, _
        ByRef binData() As Byte, ByRef strErr As String) As Boolean

        strErr = ""

        Dim idx = 0
        Dim result As Boolean

        Dim res As String = ""
        For j As Integer = 1 To MAX_RETRY_CNT
            result = True

            If SendCommand(strCmd1, res) = 0 Then
                strErr = "Comm fail (ELW)."
                result = False

            ElseIf CheckSum(res) = False Then
                strErr = "Comm fail (sum)."
                result = False
            ElseIf GetCmdData(res) = strAddr & "," & NAK Then
                strErr = "Comm fail (ELW3)."
                result = False

            ElseIf SendCommand(strCmd2, res) = 0 Or CheckSum(res) = False Or GetCmdData(res) = strAddr & "," & NAK Then
                strErr = "Comm fail (ELR2)."
                result = False
            Else
                For idx = 0 To readLen - 1

                    ' The first 15 characters of the reply are the 10-character header and
                    ' "addr,", so byte idx is the pair of hex digits at 15 + 2 × idx.
                    If Val("&H" & res.Substring(15 + idx * 2, 2)) <> binData(page * FLASH_SIZE_PAGE + idx) Then
                        strErr = "Verify fail."
                        result = False
                        Exit For
                    End If
                Next
            End If

            If result Then
                Exit For
            End If

        Next

        Return result
    End Function

    Private Sub cmbCOM_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCOM.DropDown
        ' The list is refilled on every drop-down so that newly attached ports appear.
        cmbCOM.Items.Clear()

        Dim portName As String
        For Each portName In System.IO.Ports.SerialPort.GetPortNames()
            cmbCOM.Items.Add(portName)
        Next

    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Try
            Dim ofd As New OpenFileDialog()

            ofd.Filter = "Data Files (*.bin)|*.bin|All Files (*.*)|*.*"
            ofd.FilterIndex = 1

            'ダイアログを表示する際のフォルダ
            Try
                ' If txtFileName holds an unusable path, the dialog falls back to its default
                ' folder.
                ofd.InitialDirectory = System.IO.Path.GetDirectoryName(txtFileName.Text)
            Catch ex As System.Exception
                ofd.InitialDirectory = ""
            End Try

            '初期表示するファイル名を指定
            ofd.FileName = System.IO.Path.GetFileName(txtFileName.Text)

            'ダイアログボックスを表示する
            If ofd.ShowDialog() = DialogResult.OK Then
                txtFileName.Text = ofd.FileName

            End If
        Catch ex As System.Exception

            MessageBox.Show(ex.Message, "System Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
