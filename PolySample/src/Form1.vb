' A Windows Forms panel that drives a device through the single ClassPoly instance held in poly.
' Connecting with the chosen INI file path reads the model and wave range, shows the COM port and
' starts a timer. The timer polls the device status until it reports ready, and only then enables
' Go, which sends the wavelength values. Disconnect disables Go again, and most results appear as
' status text through GetStringMsg.
Imports RalleRia
Public Class Form1

    Public poly As New RalleRia.ClassPoly

    Private Sub ButtonConnect_Click(sender As Object, e As EventArgs) Handles ButtonConnect.Click

        Dim ret As Integer
        Dim Model As String = ""
        Dim WaveRange As String = ""

        ret = poly.PolyConnect(TextBoxIniFile.Text)
        If ret = Polymsg.MSG_NO_ERROR Then

            ' Model and WaveRange are displayed after this call, so they are passed in to be
            ' filled; if it fails, nothing is shown and the timer never starts.
            If poly.GetInforData(Model, "", WaveRange) = Polymsg.MSG_NO_ERROR Then
                LabelModel.Text = Model
                LabelWaveRange.Text = WaveRange
                LabelPortNo.Text = poly.GetComPortNumber
                Timer1.Start()
            End If

        Else
            LabelStatus.Text = poly.GetStringMsg(ret)
        End If

    End Sub

    Private Sub ButtonOpen_Click(sender As Object, e As EventArgs) Handles ButtonOpen.Click

        Dim result As DialogResult
        result = OpenFileDialog1.ShowDialog
        If result = DialogResult.OK Then
            TextBoxIniFile.Text = OpenFileDialog1.FileName
        End If

    End Sub

    Private Sub ButtonGo_Click(sender As Object, e As EventArgs) Handles ButtonGo.Click

        Dim ret As Integer

        ' The raw text is passed without parsing, and the message for the result is shown whether
        ' it succeeds or fails.
        ret = poly.SetWavelength(TextBoxCWL.Text, TextBoxFWHM.Text)
        LabelStatus.Text = poly.GetStringMsg(ret)

    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Dim ret As Integer
        ret = poly.GetDeviceStatus

        ' Any other status, for example MSG_DEVICE_BUSY (5), leaves the timer running and only
        ' updates the label until MSG_DEVICE_READY (6) arrives.
        If ret = Polymsg.MSG_DEVICE_READY Then
            Timer1.Stop()
            ButtonGo.Enabled = True
        End If

        LabelStatus.Text = poly.GetStringMsg(ret)


    End Sub

    Private Sub ButtonExit_Click(sender As Object, e As EventArgs) Handles ButtonExit.Click
        Me.Close()
    End Sub

    Private Sub ButtonDisconnect_Click(sender As Object, e As EventArgs) Handles ButtonDisconnect.Click
        LabelStatus.Text = poly.GetStringMsg(poly.Disconnect())
        ' Go can then be re-enabled only when the timer sees the device ready after a later
        ' connect.
        ButtonGo.Enabled = False
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        TextBox1.Text = poly.GetDllVer
    End Sub
End Class
