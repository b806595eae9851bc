<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnSS = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbCOM = New System.Windows.Forms.ComboBox
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.chkEraseTabs = New System.Windows.Forms.CheckBox
        Me.cmbSdColor = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnDefault = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnSS
        '
        Me.btnSS.Location = New System.Drawing.Point(17, 120)
        Me.btnSS.Name = "btnSS"
        Me.btnSS.Size = New System.Drawing.Size(200, 92)
        Me.btnSS.TabIndex = 7
        Me.btnSS.Text = "Screen Shot"
        Me.btnSS.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(36, 14)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "COM"
        '
        'cmbCOM
        '
        Me.cmbCOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCOM.FormattingEnabled = True
        Me.cmbCOM.Location = New System.Drawing.Point(77, 17)
        Me.cmbCOM.Name = "cmbCOM"
        Me.cmbCOM.Size = New System.Drawing.Size(140, 21)
        Me.cmbCOM.TabIndex = 1
        '
        'SerialPort1
        '
        Me.SerialPort1.BaudRate = 921600
        Me.SerialPort1.Parity = System.IO.Ports.Parity.Even
        '
        'chkEraseTabs
        '
        Me.chkEraseTabs.AutoSize = True
        Me.chkEraseTabs.Location = New System.Drawing.Point(17, 59)
        Me.chkEraseTabs.Name = "chkEraseTabs"
        Me.chkEraseTabs.Size = New System.Drawing.Size(88, 18)
        Me.chkEraseTabs.TabIndex = 8
        Me.chkEraseTabs.Text = "Erase tabs"
        Me.chkEraseTabs.UseVisualStyleBackColor = True
        '
        'cmbSdColor
        '
        Me.cmbSdColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSdColor.FormattingEnabled = True
        Me.cmbSdColor.Location = New System.Drawing.Point(77, 82)
        Me.cmbSdColor.Name = "cmbSdColor"
        Me.cmbSdColor.Size = New System.Drawing.Size(140, 21)
        Me.cmbSdColor.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 85)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "SD color"
        '
        'btnDefault
        '
        Me.btnDefault.Location = New System.Drawing.Point(17, 249)
        Me.btnDefault.Name = "btnDefault"
        Me.btnDefault.Size = New System.Drawing.Size(75, 23)
        Me.btnDefault.TabIndex = 9
        Me.btnDefault.Text = "Default"
        Me.btnDefault.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(238, 284)
        Me.Controls.Add(Me.btnDefault)
        Me.Controls.Add(Me.chkEraseTabs)
        Me.Controls.Add(Me.cmbSdColor)
        Me.Controls.Add(Me.cmbCOM)
        Me.Controls.Add(Me.btnSS)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label3)
        Me.Font = New System.Drawing.Font("MS UI Gothic", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.Text = "SDM-6000"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnSS As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbCOM As System.Windows.Forms.ComboBox
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents chkEraseTabs As System.Windows.Forms.CheckBox
    Friend WithEvents cmbSdColor As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnDefault As System.Windows.Forms.Button
End Class
