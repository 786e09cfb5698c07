''' <summary>Runs stubs/filter_device.py for the tests of one class.</summary>
Public NotInheritable Class StandInDevice
    Implements IDisposable

    ''' <summary>
    ''' Table is computed once, on first use of the class, by the same upward search as the script
    ''' path.
    ''' </summary>
    Public Shared ReadOnly Table As String = Path.Combine(FindStubs(), "filter_table.dat")
    Private ReadOnly device As Process

    Public Sub New()
        Dim start As New ProcessStartInfo("python3", Path.Combine(FindStubs(), "filter_device.py"))
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        device = Process.Start(start)
        ' This blocks until the script's first line, which must begin with "ready". If the process
        ' ends without printing, ReadLine returns Nothing and StartsWith throws, which also fails
        ' the fixture.
        If Not device.StandardOutput.ReadLine().StartsWith("ready") Then
            Throw New InvalidOperationException("The stand-in device did not start.")
        End If
        ' Keeps reading, so that the device never waits on a full pipe.
        Dim reader As New Thread(Sub()
                                     Do While device.StandardOutput.ReadLine() IsNot Nothing
                                     Loop
                                 End Sub)
        ' As a background thread, a reader still blocked in ReadLine does not keep the test host
        ' alive.
        reader.IsBackground = True
        reader.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The system kill command stops the script by its process id, and then this waits until
        ' the process has actually exited.
        Process.Start("kill", device.Id.ToString()).WaitForExit()
        device.WaitForExit()
    End Sub

    Private Shared Function FindStubs() As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' The search climbs from the output directory toward the root. If no ancestor holds stubs,
        ' dir becomes Nothing and reading FullName throws.
        Do Until Directory.Exists(Path.Combine(dir.FullName, "stubs"))
            dir = dir.Parent
        Loop
        Return Path.Combine(dir.FullName, "stubs")
    End Function
End Class
