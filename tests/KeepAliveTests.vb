''' <summary>
''' The service's jobs in a scratch working directory, where its Windows paths (c:\sonda\...) are
''' plain file names; the tests of this class run one after another.
''' </summary>
Public Class KeepAliveTests
    Implements IDisposable

    ''' <summary>
    ''' Captured at construction so Dispose can put back the process-wide working directory, which
    ''' other tests would otherwise keep seeing as the scratch one.
    ''' </summary>
    Private ReadOnly OldDir As String = Environment.CurrentDirectory
    ''' <summary>
    ''' A random name under the temp folder gives each test instance its own directory, because
    ''' xUnit builds a new class instance for each test.
    ''' </summary>
    Private ReadOnly ScratchDir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(ScratchDir)
        Environment.CurrentDirectory = ScratchDir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = OldDir
        ' The recursive delete also removes the INI, log and data files created during the test.
        Directory.Delete(ScratchDir, True)
    End Sub

    Private Shared Function NewService() As KeepAlive
        ' The True argument lets Activator call a non-public parameterless constructor, so the
        ' service is built without a service host.
        Return CType(Activator.CreateInstance(GetType(KeepAlive), True), KeepAlive)
    End Function

    Private Shared Function Invoke(ByVal Target As Object, ByVal Name As String, ByVal Args() As Object) As Object
        ' GetMethod returns Nothing for an unknown name, so a renamed method shows up here as a
        ' NullReferenceException rather than a clear failure.
        Return GetType(KeepAlive).GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Target, Args)
    End Function

    Private Shared Function FreePort() As Integer
        ' Port 0 asks the system for any free loopback port; the probe is stopped so a listener
        ' can bind that port next.
        Dim Probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        FreePort = CType(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()
    End Function

    ' Answers one request on the port with Reply; the task gives "path body" of that request. The
    ' listener stays open: under Mono, stopping it at once can cut the answer short.
    Private Shared Function ServeOnce(ByVal Port As Integer, ByVal Reply As String) As Task(Of String)
        Dim Listener As New HttpListener()
        Listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
        Listener.Start()
        Return Task.Run(Function()
                            Dim Context As HttpListenerContext = Listener.GetContext()
                            Dim Body As String = New StreamReader(Context.Request.InputStream).ReadToEnd()
                            ' The reply bytes become the whole response body, and True makes Close
                            ' block until they are written.
                            Context.Response.Close(Text.Encoding.UTF8.GetBytes(Reply), True)
                            Return Context.Request.Url.AbsolutePath & " " & Body
                        End Function)
    End Function

    <Fact>
    Public Sub TimerCyclePostsTheReportToServer1()
        Dim Port As Integer = FreePort()
        File.WriteAllText("c:\sonda\QOE.ini", "[QOE]" & vbLf & "WORKINGID=probe7" & vbLf & "SERVER1=http://127.0.0.1:" & Port & vbLf)
        Dim Received As Task(Of String) = ServeOnce(Port, "OK")

        ' Calling the timer handler directly runs one report cycle without waiting out the
        ' interval.
        Invoke(NewService(), "oTimer_Elapsed", New Object() {})

        ' Wait returns False after two seconds with no request, so the test fails with this
        ' message instead of hanging.
        Assert.True(Received.Wait(2000), "nothing was posted")
        ' With WORKINGID=probe7, the body must hold mac, then unixTime as BSW plus ten digits,
        ' then percentaje=100, in this order.
        Assert.Matches("^/api/ari mac=probe7&unixTime=BSW\d{10}&percentaje=100$", Received.Result)
    End Sub

    <Fact>
    Public Sub StartMakesDataFileAndLogThenOnStartAndOnStopRunTheTimer()
        Dim Service As KeepAlive = NewService()
        Assert.True(File.Exists("c:\sonda\KeepAlive\BackupData.log"))
        Assert.Matches("^\d{1,2}:\d{2}:\d{2}.* - INICIO DE SERVICIO KEEPALIVE$", File.ReadAllLines("c:\sonda\LogKeepAlive.txt").Single())

        ' Reads the private timer field to check Enabled without waiting for it to fire.
        Dim Timer As Timers.Timer = GetType(KeepAlive).GetField("oTimer", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Service)
        Assert.False(Timer.Enabled)
        Invoke(Service, "OnStart", New Object() {New String() {}})
        Assert.True(Timer.Enabled)
        Assert.Equal(600000, Timer.Interval)
        Invoke(Service, "OnStop", New Object() {})
        Assert.False(Timer.Enabled)
    End Sub

    <Fact>
    Public Sub PostReturnsTheAnswerOrNullErrorWhenNothingAnswers()
        Dim Port As Integer = FreePort()
        Dim Received As Task(Of String) = ServeOnce(Port, "accepted")
        Dim Service As KeepAlive = NewService()

        Assert.Equal("accepted", Service.post("http://127.0.0.1:" & Port & "/api/ari", "a=1", 5000, False))
        Assert.Equal("/api/ari a=1", Received.Result)
        ' A second free port has no listener, so the connection fails and post returns this
        ' literal string rather than throwing.
        Assert.Equal("_NULL Error.", Service.post("http://127.0.0.1:" & FreePort() & "/api/ari", "a=1", 5000, False))
    End Sub

    <Fact>
    Public Sub WriteLogAppendsATimedLine()
        Dim Service As KeepAlive = NewService()
        Service.WriteLog("first")
        Service.WriteLog("second")

        Dim Lines() As String = File.ReadAllLines("c:\sonda\LogKeepAlive.txt")
        ' The constructor has already logged its start line, so the test checks the second-last
        ' line instead of a fixed index.
        Assert.EndsWith(" - first", Lines(Lines.Length - 2))
        Assert.Matches("^\d{1,2}:\d{2}:\d{2}.* - second$", Lines.Last())
    End Sub

    <Fact>
    Public Sub InstallerRegistersKeepAliveServiceUnderLocalSystem()
        Dim Installers As Configuration.Install.InstallerCollection = New ProjectInstaller().Installers
        ' Single throws unless the collection holds exactly one installer of each type.
        Assert.Equal("KeepAliveService", Installers.OfType(Of ServiceProcess.ServiceInstaller)().Single().ServiceName)
        Assert.Equal(ServiceProcess.ServiceAccount.LocalSystem, Installers.OfType(Of ServiceProcess.ServiceProcessInstaller)().Single().Account)
    End Sub

End Class
