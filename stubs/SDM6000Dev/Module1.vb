' Stand-in for the device: answers the two programs' commands on a serial port from its own
' state (model, version, a flash image file, screen shot settings) and prints each command and
' its answer.
' Usage: mono SDM6000Dev.exe PORT IMAGE [VERSION] [MODEL]
Imports System.Globalization
Imports System.IO
Imports System.IO.Ports

Module Module1

    Private Const STX As Char = ChrW(2)
    Private Const ETX As Char = ChrW(3)
    Private Const EOT As Char = ChrW(4)
    Private Const ACK As Char = ChrW(6)
    Private Const NAK As Char = ChrW(&H15)
    Private Const PAGE_SIZE As Integer = 256
    Private Const SECTOR_SIZE As Integer = 4096
    Private Const FLASH_SIZE As Integer = &H400000
    Private Const SHOT_POLLS As Integer = 3

    Private flash As FileStream
    Private version As String = "10100"
    Private model As String = "SDM6000"
    Private eraseTabs As String = "0"
    Private sdColor As String = "0"
    Private shotPolls As Integer = 0

    Sub Main(ByVal args() As String)
        If args.Length > 2 Then version = args(2)
        If args.Length > 3 Then model = args(3)

        ' A new image is all FF, as erased flash. An existing one keeps its size, so a smaller
        ' file stands for a device with less flash.
        Dim isNew As Boolean = Not File.Exists(args(1))
        flash = New FileStream(args(1), FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite)
        If isNew Then
            FillFF(0, FLASH_SIZE)
        End If

        Dim port As New SerialPort(args(0), 921600, Parity.Even)
        port.Open()
        Console.WriteLine("Device " & model & " version " & version & " on " & args(0))

        Dim frame As String = ""
        Dim buf(4095) As Byte
        Do
            Dim n As Integer = port.Read(buf, 0, buf.Length)
            For i As Integer = 0 To n - 1
                If buf(i) = AscW(STX) Then frame = ""
                frame &= ChrW(buf(i))
                If buf(i) = AscW(EOT) Then
                    port.Write(Answer(frame))
                    frame = ""
                End If
            Next
        Loop
    End Sub

    ' STX "0000" command ETX sum EOT in, STX "0000" first five characters of the command, data,
    ' ETX sum EOT out.
    Private Function Answer(ByVal frame As String) As String
        Dim etxIdx As Integer = frame.IndexOf(ETX)
        Dim cmd As String = ""
        Dim data As String
        If frame.Length < 10 OrElse etxIdx < 5 OrElse frame.Length <> etxIdx + 4 Then
            data = NAK
        Else
            cmd = frame.Substring(5, etxIdx - 5)
            If Sum(frame.Substring(0, etxIdx + 1)) <> frame.Substring(etxIdx + 1, 2) Then
                data = Refuse(cmd)
            Else
                data = Execute(cmd)
            End If
        End If
        Console.WriteLine("< " & Show(cmd))
        Console.WriteLine("> " & Show(data))

        Dim reply As String = STX & "0000" & Left(cmd, 5) & data & ETX
        Return reply & Sum(reply) & EOT
    End Function

    Private Function Execute(ByVal cmd As String) As String
        Dim arg As String = Mid(cmd, 6)
        Select Case Left(cmd, 5)
            Case "RC,R,"
                Return model
            Case "VP,R,"
                Return version
            Case "PC,S,", "EX,S,"
                Return ACK
            Case "EX,W,"
                Console.WriteLine("Display: " & arg)
                Return ACK
            Case "EL,R,"
                Dim page As Integer = Address(arg, 0, PAGE_SIZE)
                If page < 0 Then Return Refuse(cmd)
                Dim bytes(PAGE_SIZE - 1) As Byte
                flash.Seek(page * PAGE_SIZE, SeekOrigin.Begin)
                flash.Read(bytes, 0, PAGE_SIZE)
                Return Left(arg, 4) & "," & BitConverter.ToString(bytes).Replace("-", "")
            Case "EL,C,"
                Dim sector As Integer = Address(arg, 0, SECTOR_SIZE)
                If sector < 0 Then Return Refuse(cmd)
                FillFF(sector * SECTOR_SIZE, SECTOR_SIZE)
                Return Left(arg, 4) & "," & ACK
            Case "EL,W,"
                Dim page As Integer = Address(arg, PAGE_SIZE * 2 + 1, PAGE_SIZE)
                If page < 0 OrElse Mid(arg, 5, 1) <> "," Then Return Refuse(cmd)
                Dim bytes(PAGE_SIZE - 1) As Byte
                For i As Integer = 0 To PAGE_SIZE - 1
                    If Not Byte.TryParse(arg.Substring(5 + i * 2, 2), NumberStyles.AllowHexSpecifier, _
                        CultureInfo.InvariantCulture, bytes(i)) Then Return Refuse(cmd)
                Next
                flash.Seek(page * PAGE_SIZE, SeekOrigin.Begin)
                flash.Write(bytes, 0, PAGE_SIZE)
                flash.Flush()
                Return Left(arg, 4) & "," & ACK
            Case "SS,W,"
                Dim parts() As String = arg.Split(","c)
                If parts.Length <> 2 Then Return NAK
                eraseTabs = parts(0)
                sdColor = parts(1)
                shotPolls = SHOT_POLLS
                Console.WriteLine("Screen shot: erase tabs " & eraseTabs & ", color " & sdColor)
                Return ACK
            Case "SS,C,"
                ' Busy for a few polls, then done.
                If shotPolls > 0 Then
                    shotPolls -= 1
                    Return "0"
                End If
                Return ACK
            Case "UX,W,"
                eraseTabs = "0"
                sdColor = "0"
                Console.WriteLine("Reset to defaults: erase tabs " & eraseTabs & ", color " & sdColor)
                Return ACK
        End Select
        Return NAK
    End Function

    ' NAK, after the address where the command gives one.
    Private Function Refuse(ByVal cmd As String) As String
        If Left(cmd, 3) = "EL," AndAlso cmd.Length >= 9 Then
            Return cmd.Substring(5, 4) & "," & NAK
        End If
        Return NAK
    End Function

    ' The four hex digits at the start of arg as a page or sector number, or -1 when they are not
    ' hex, arg has not exactly dataLen more characters, or the unit lies outside the image.
    Private Function Address(ByVal arg As String, ByVal dataLen As Integer, ByVal unitSize As Integer) As Integer
        Dim num As Integer
        If arg.Length <> 4 + dataLen OrElse Not Integer.TryParse(Left(arg, 4), _
            NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, num) Then Return -1
        If (num + 1) * unitSize > flash.Length Then Return -1
        Return num
    End Function

    Private Sub FillFF(ByVal start As Integer, ByVal count As Integer)
        Dim bytes(count - 1) As Byte
        For i As Integer = 0 To count - 1
            bytes(i) = &HFF
        Next
        flash.Seek(start, SeekOrigin.Begin)
        flash.Write(bytes, 0, count)
        flash.Flush()
    End Sub

    ' Negated sum of the character codes, low byte, as two hex digits.
    Private Function Sum(ByVal str As String) As String
        Dim total As Integer = 0
        For Each c As Char In str
            total -= AscW(c)
        Next
        Return Hex(total And &HFF).PadLeft(2, "0"c)
    End Function

    Private Function Show(ByVal str As String) As String
        Return str.Replace(ACK, "<ACK>").Replace(NAK, "<NAK>")
    End Function

End Module
