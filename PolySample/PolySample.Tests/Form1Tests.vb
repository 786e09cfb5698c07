''' <summary>Form1 on a shown window, against the stand-in device from stubs/.</summary>
Public Class Form1Tests
    Implements IClassFixture(Of StandInDevice), IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for every test, so each test gets its own Form1,
    ''' while the device fixture is shared by all tests of the class.
    ''' </summary>
    Private ReadOnly form As New Form1

    Public Sub New(device As StandInDevice)
        form.Show()
    End Sub

    ' A port left open would take the device's replies from the next test.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disconnect must come before Dispose, because poly is reached through the form.
        form.poly.Disconnect()
        form.Dispose()
    End Sub

    Private Sub Connect(table As String)
        ' Connect takes the table path from the text box, as a user would type it, so an empty
        ' string here exercises the file check.
        form.TextBoxIniFile.Text = table
        form.ButtonConnect.PerformClick()
    End Sub

    ''' <summary>Pumps the window's messages, Timer1 among them, until done is true.</summary>
    Private Shared Sub PumpUntil(done As Func(Of Boolean))
        ' Twenty seconds is the limit; past it Assert.True fails the test with "timed out" instead
        ' of letting it hang.
        Dim deadline = DateTime.Now.AddSeconds(20)
        Do Until done()
            Assert.True(DateTime.Now < deadline, "timed out")
            ' DoEvents lets Timer1 tick on this thread, and the 20 ms sleep keeps the loop from
            ' spinning, so done is rechecked about fifty times a second.
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
    End Sub

    <Fact>
    Public Sub DllVerButtonShowsTheLibraryVersion()
        form.Button1.PerformClick()
        Assert.Equal("V5.7", form.TextBox1.Text)
    End Sub

    <Fact>
    Public Sub ConnectFillsTheLabels()
        Connect(StandInDevice.Table)
        Assert.Equal("SIM-6", form.LabelModel.Text)
        Assert.Equal("400-700", form.LabelWaveRange.Text)
        Assert.Equal("/dev/ttyUSB0", form.LabelPortNo.Text)
    End Sub

    <Fact>
    Public Sub PollingEnablesGoOnceTheDeviceIsReady()
        Connect(StandInDevice.Table)
        ' Connecting alone does not enable Go; the form's polling must first see the device report
        ' ready.
        PumpUntil(Function() form.ButtonGo.Enabled)
        Assert.Equal("Device ready.", form.LabelStatus.Text)
    End Sub

    <Fact>
    Public Sub GoSetsTheWavelengthOrNamesOneTheTableLacks()
        Connect(StandInDevice.Table)
        PumpUntil(Function() form.ButtonGo.Enabled)
        form.TextBoxCWL.Text = "550.0"
        form.TextBoxFWHM.Text = "10"
        form.ButtonGo.PerformClick()
        Assert.Equal("No error.", form.LabelStatus.Text)
        form.TextBoxCWL.Text = "600.0"
        form.ButtonGo.PerformClick()
        ' 600.0 falls inside the 400-700 range shown on connect, yet the table lacks it, so the
        ' status gives the error code followed by both requested values.
        Assert.Equal("ERRDV21 : Out of range. CWL:600.0 , FWHM:10", form.LabelStatus.Text)
    End Sub

    <Fact>
    Public Sub DisconnectClosesTheDeviceAndTurnsGoOff()
        Connect(StandInDevice.Table)
        PumpUntil(Function() form.ButtonGo.Enabled)
        form.ButtonDisconnect.PerformClick()
        Assert.Equal("Device closed.", form.LabelStatus.Text)
        Assert.False(form.ButtonGo.Enabled)
    End Sub

    <Fact>
    Public Sub ConnectWithAnEmptyPathShowsTheFileError()
        Connect("")
        Assert.Equal("ERRDV02 : File not found.", form.LabelStatus.Text)
        Assert.False(form.ButtonGo.Enabled)
    End Sub
End Class
