<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ButtonConnect = New System.Windows.Forms.Button()
        Me.LabelStatus = New System.Windows.Forms.Label()
        Me.LabelModel = New System.Windows.Forms.Label()
        Me.LabelWaveRange = New System.Windows.Forms.Label()
        Me.LabelPortNo = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBoxCWL = New System.Windows.Forms.TextBox()
        Me.TextBoxFWHM = New System.Windows.Forms.TextBox()
        Me.TextBoxIniFile = New System.Windows.Forms.TextBox()
        Me.ButtonOpen = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ButtonGo = New System.Windows.Forms.Button()
        Me.ButtonExit = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ButtonDisconnect = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'ButtonConnect
        '
        Me.ButtonConnect.Location = New System.Drawing.Point(9, 47)
        Me.ButtonConnect.Name = "ButtonConnect"
        Me.ButtonConnect.Size = New System.Drawing.Size(141, 34)
        Me.ButtonConnect.TabIndex = 2
        Me.ButtonConnect.Text = "Connect"
        Me.ButtonConnect.UseVisualStyleBackColor = True
        '
        'LabelStatus
        '
        Me.LabelStatus.AutoSize = True
        Me.LabelStatus.Location = New System.Drawing.Point(10, 298)
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Size = New System.Drawing.Size(71, 12)
        Me.LabelStatus.TabIndex = 3
        Me.LabelStatus.Text = "LabelStatus"
        '
        'LabelModel
        '
        Me.LabelModel.AutoSize = True
        Me.LabelModel.BackColor = System.Drawing.Color.White
        Me.LabelModel.Location = New System.Drawing.Point(63, 103)
        Me.LabelModel.Name = "LabelModel"
        Me.LabelModel.Size = New System.Drawing.Size(40, 12)
        Me.LabelModel.TabIndex = 4
        Me.LabelModel.Text = "Model"
        '
        'LabelWaveRange
        '
        Me.LabelWaveRange.AutoSize = True
        Me.LabelWaveRange.BackColor = System.Drawing.Color.White
        Me.LabelWaveRange.Location = New System.Drawing.Point(63, 128)
        Me.LabelWaveRange.Name = "LabelWaveRange"
        Me.LabelWaveRange.Size = New System.Drawing.Size(75, 12)
        Me.LabelWaveRange.TabIndex = 4
        Me.LabelWaveRange.Text = "Wave Range"
        '
        'LabelPortNo
        '
        Me.LabelPortNo.AutoSize = True
        Me.LabelPortNo.BackColor = System.Drawing.Color.White
        Me.LabelPortNo.Location = New System.Drawing.Point(63, 154)
        Me.LabelPortNo.Name = "LabelPortNo"
        Me.LabelPortNo.Size = New System.Drawing.Size(43, 12)
        Me.LabelPortNo.TabIndex = 4
        Me.LabelPortNo.Text = "PortNo"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 103)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 12)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Model:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(13, 128)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(45, 12)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Range:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(13, 154)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(47, 12)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "PortNo:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 189)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(31, 12)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "CWL"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 220)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(41, 12)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "FWHM"
        '
        'TextBoxCWL
        '
        Me.TextBoxCWL.Location = New System.Drawing.Point(68, 186)
        Me.TextBoxCWL.Name = "TextBoxCWL"
        Me.TextBoxCWL.Size = New System.Drawing.Size(73, 21)
        Me.TextBoxCWL.TabIndex = 5
        Me.TextBoxCWL.Text = "0"
        '
        'TextBoxFWHM
        '
        Me.TextBoxFWHM.Location = New System.Drawing.Point(68, 216)
        Me.TextBoxFWHM.Name = "TextBoxFWHM"
        Me.TextBoxFWHM.Size = New System.Drawing.Size(73, 21)
        Me.TextBoxFWHM.TabIndex = 5
        Me.TextBoxFWHM.Text = "0"
        '
        'TextBoxIniFile
        '
        Me.TextBoxIniFile.Location = New System.Drawing.Point(12, 12)
        Me.TextBoxIniFile.Name = "TextBoxIniFile"
        Me.TextBoxIniFile.Size = New System.Drawing.Size(201, 21)
        Me.TextBoxIniFile.TabIndex = 6
        '
        'ButtonOpen
        '
        Me.ButtonOpen.Location = New System.Drawing.Point(219, 12)
        Me.ButtonOpen.Name = "ButtonOpen"
        Me.ButtonOpen.Size = New System.Drawing.Size(66, 29)
        Me.ButtonOpen.TabIndex = 7
        Me.ButtonOpen.Text = "open"
        Me.ButtonOpen.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ButtonGo
        '
        Me.ButtonGo.Enabled = False
        Me.ButtonGo.Location = New System.Drawing.Point(156, 186)
        Me.ButtonGo.Name = "ButtonGo"
        Me.ButtonGo.Size = New System.Drawing.Size(114, 52)
        Me.ButtonGo.TabIndex = 8
        Me.ButtonGo.Text = "Go"
        Me.ButtonGo.UseVisualStyleBackColor = True
        '
        'ButtonExit
        '
        Me.ButtonExit.Location = New System.Drawing.Point(8, 252)
        Me.ButtonExit.Name = "ButtonExit"
        Me.ButtonExit.Size = New System.Drawing.Size(276, 34)
        Me.ButtonExit.TabIndex = 2
        Me.ButtonExit.Text = "Exit"
        Me.ButtonExit.UseVisualStyleBackColor = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'ButtonDisconnect
        '
        Me.ButtonDisconnect.Location = New System.Drawing.Point(156, 47)
        Me.ButtonDisconnect.Name = "ButtonDisconnect"
        Me.ButtonDisconnect.Size = New System.Drawing.Size(128, 33)
        Me.ButtonDisconnect.TabIndex = 9
        Me.ButtonDisconnect.Text = "Disconnect"
        Me.ButtonDisconnect.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(183, 103)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(78, 27)
        Me.Button1.TabIndex = 10
        Me.Button1.Text = "DLL ver"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(183, 136)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(78, 21)
        Me.TextBox1.TabIndex = 11
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(296, 319)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ButtonDisconnect)
        Me.Controls.Add(Me.ButtonGo)
        Me.Controls.Add(Me.ButtonOpen)
        Me.Controls.Add(Me.TextBoxIniFile)
        Me.Controls.Add(Me.TextBoxFWHM)
        Me.Controls.Add(Me.TextBoxCWL)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LabelPortNo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LabelWaveRange)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LabelModel)
        Me.Controls.Add(Me.LabelStatus)
        Me.Controls.Add(Me.ButtonExit)
        Me.Controls.Add(Me.ButtonConnect)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButtonConnect As System.Windows.Forms.Button
    Friend WithEvents LabelStatus As System.Windows.Forms.Label
    Friend WithEvents LabelModel As System.Windows.Forms.Label
    Friend WithEvents LabelWaveRange As System.Windows.Forms.Label
    Friend WithEvents LabelPortNo As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBoxCWL As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxFWHM As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxIniFile As System.Windows.Forms.TextBox
    Friend WithEvents ButtonOpen As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ButtonGo As System.Windows.Forms.Button
    Friend WithEvents ButtonExit As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ButtonDisconnect As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

End Class
