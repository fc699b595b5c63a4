Imports System.Net

''' <summary>
''' One device stand-in (stubs/Device) on a loopback address of its own, with its state in a temp folder;
''' Dispose stops it.
''' </summary>
Friend NotInheritable Class DeviceHost
    Implements IDisposable

    Private Shared ReadOnly ms_rndAddress As New Random()
    Public ReadOnly Type As DeviceType
    Public ReadOnly DeviceID As Guid = Guid.NewGuid()
    Public ReadOnly Name As String = "Dev" & DeviceID.ToString("N").Substring(0, 6)
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "dalrelia-device-" & DeviceID.ToString("N"))
    Public ReadOnly Endpoint As New IPEndPoint(IPAddress.Parse("127." & ms_rndAddress.Next(20, 250) & "." & ms_rndAddress.Next(256) & "." & ms_rndAddress.Next(1, 255)), 7100)
    Private ReadOnly m_pProcess As Process
    Private ReadOnly m_sbOutput As New Text.StringBuilder

    Public Sub New(dtType As DeviceType)
        Type = dtType
        Dim strRoot As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(strRoot, "stubs"))
            strRoot = Path.GetDirectoryName(strRoot.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Dim strDll As String = Path.Combine(strRoot, "stubs", "Device", "bin", "Debug", "net10.0", "DeviceStandIn.dll")
        m_pProcess = Process.Start(New ProcessStartInfo("dotnet", String.Format("""{0}"" {1} {2} {3} {4} ""{5}"" ""{5}.scans""", strDll, CInt(dtType), DeviceID, Name, Endpoint, Folder)) With {
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True})
        m_pProcess.StandardInput.Close()
        AddHandler m_pProcess.OutputDataReceived, AddressOf Output
        AddHandler m_pProcess.ErrorDataReceived, AddressOf Output
        m_pProcess.BeginOutputReadLine()
        m_pProcess.BeginErrorReadLine()
        WaitFor("sync on", 1)
    End Sub

    Private Sub Output(sender As Object, e As DataReceivedEventArgs)
        SyncLock m_sbOutput
            m_sbOutput.AppendLine(e.Data)
        End SyncLock
    End Sub

    ''' <summary>Takes a scan "code,location,count" on the device, as a user does, and waits for it to be recorded.</summary>
    Public Sub Scan(strLine As String)
        Dim intBefore As Integer = Count("scan recorded")
        File.AppendAllText(Folder & ".scans", strLine & vbLf)
        WaitFor("scan recorded", intBefore + 1)
    End Sub

    Private Function Count(strText As String) As Integer
        SyncLock m_sbOutput
            Return m_sbOutput.ToString().Split({strText}, StringSplitOptions.None).Length - 1
        End SyncLock
    End Function

    Private Sub WaitFor(strText As String, intTimes As Integer)
        Dim swWatch As Stopwatch = Stopwatch.StartNew()
        Do Until Count(strText) >= intTimes
            If swWatch.ElapsedMilliseconds > 15000 OrElse m_pProcess.HasExited Then Throw New TimeoutException("Device stand-in: no '" & strText & "'. Output:" & vbLf & m_sbOutput.ToString())
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_pProcess.HasExited Then m_pProcess.Kill()
        m_pProcess.WaitForExit()
        m_pProcess.Dispose()
        Directory.Delete(Folder, True)
        File.Delete(Folder & ".scans")
    End Sub
End Class

Friend Module TestHosts

    ''' <summary>
    ''' Points the program at a new, empty database of the SQL Server stand-in named by DALRELIA_TEST_SQL
    ''' (test.sh runs it) and loads it.
    ''' </summary>
    Public Sub UseNewDatabase()
        Dim scbBuilder As New SqlClient.SqlConnectionStringBuilder(Environment.GetEnvironmentVariable("DALRELIA_TEST_SQL")) With {.InitialCatalog = "T" & Guid.NewGuid().ToString("N")}
        modMain.Settings = New clsSettings With {.ConnectionString = scbBuilder.ConnectionString}
        Assert.True(Database.Database.Initialize(scbBuilder.ConnectionString), "DALRELIA_TEST_SQL must name the SQL Server stand-in")
    End Sub

    ''' <summary>
    ''' Answers the next modal dialog of type T as a user would: a WinForms timer on this (the UI) thread finds it
    ''' among Application.OpenForms and runs act on it.
    ''' </summary>
    Public Sub Answer(Of T As Form)(act As Action(Of T))
        Dim tmrPoll As New Timer With {.Interval = 50}
        AddHandler tmrPoll.Tick, Sub()
                                     Dim frmDialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
                                     If frmDialog Is Nothing Then Return
                                     tmrPoll.Dispose()
                                     act(frmDialog)
                                 End Sub
        tmrPoll.Start()
    End Sub

End Module
