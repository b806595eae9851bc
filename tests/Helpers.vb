Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' What the form tests share: the stand-ins that run.sh starts, the COM drop-down and the message
' boxes.
Friend Module Helpers

    Public Const DEV_DIR As String = "/tmp/sdm6000-tests"
    Public Const PORT_DEVICE As String = "/dev/ttyUSBtest"
    Public Const PORT_OLD As String = "/dev/ttyUSBold"
    Public Const PORT_OTHER As String = "/dev/ttyUSBother"
    Public Const PORT_MUTE As String = "/dev/ttyUSBmute"
    Public Const PORT_SMALL As String = "/dev/ttyUSBsmall"
    Public Const PORT_GONE As String = "/dev/ttyUSBgone"

    ' Opens the drop-down, as a user does, and picks the port from the list it fills. PORT_GONE is
    ' listed, then removed, as an adapter pulled out after the list was filled.
    Public Sub PickPort(ByVal cmb As ComboBox, ByVal port As String)
        If port = PORT_GONE Then File.WriteAllText(PORT_GONE, "")
        cmb.DroppedDown = True
        cmb.DroppedDown = False
        cmb.SelectedItem = port
        Assert.Equal(port, cmb.Text)
        If port = PORT_GONE Then File.Delete(PORT_GONE)
    End Sub

    ' What the stand-in on PORT_DEVICE has printed.
    Public Function DeviceLog() As String
        Using fs As New FileStream(Path.Combine(DEV_DIR, "test.log"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Return New StreamReader(fs).ReadToEnd()
        End Using
    End Function

    Public Function ReadFlash(ByVal address As Integer, ByVal count As Integer) As Byte()
        Dim bytes(count - 1) As Byte
        Using fs As New FileStream(Path.Combine(DEV_DIR, "test.img"), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            fs.Seek(address, SeekOrigin.Begin)
            fs.Read(bytes, 0, count)
        End Using
        Return bytes
    End Function

End Module

' Answers the modal boxes that a click opens: a timer finds each open message box, keeps its text
' and clicks the next answer's button (OK when none is left).
Friend Class Answerer
    Implements IDisposable

    Public Texts As New List(Of String)
    Private answers As Queue(Of String)
    Private answered As New List(Of Form)
    Private WithEvents tmrAnswer As New System.Windows.Forms.Timer With {.Interval = 100}

    Public Sub New(ByVal ParamArray answers() As String)
        Me.answers = New Queue(Of String)(answers)
        tmrAnswer.Start()
    End Sub

    Private Sub tmrAnswer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrAnswer.Tick
        For Each frm As Form In Application.OpenForms
            Dim text As FieldInfo = frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text IsNot Nothing AndAlso Not answered.Contains(frm) Then
                answered.Add(frm)
                Texts.Add(CStr(text.GetValue(frm)))
                Dim answer As String = If(answers.Count > 0, answers.Dequeue(), "OK")
                ClickButton(frm, answer)
                Exit Sub
            End If
        Next
    End Sub

    Public Shared Sub ClickButton(ByVal frm As Control, ByVal text As String)
        For Each ctl As Control In frm.Controls
            If TypeOf ctl Is Button AndAlso ctl.Text.Replace("&", "") = text Then
                CType(ctl, Button).PerformClick()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmrAnswer.Dispose()
    End Sub

End Class
