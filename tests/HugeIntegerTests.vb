Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports System.Web.Services.Protocols
Imports Xunit

''' <summary>
''' Starts the stand-in service once for the run, at the address that example/App.config names.
''' </summary>
Public Class StandInFixture
    Implements IDisposable

    ''' <summary>
    ''' HttpListener matches requests by prefix, so this address lies under the prefix given to the
    ''' service below. Answer ignores the rest of the path.
    ''' </summary>
    Public Const Url As String = "http://localhost:8765/hugeinteger/hugeinteger.asmx"

    Private ReadOnly service As New HugeIntegerService.HugeIntegerService("http://localhost:8765/hugeinteger/")

    Public Sub New()
        ' Start returns once the listener is open and the serving thread is launched, so the first
        ' test can call at once.
        Me.service.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stop sets its flag before closing, so the failing GetContext on the serving thread ends
        ' that thread quietly.
        Me.service.Stop()
    End Sub
End Class

''' <summary>
''' Through IClassFixture, xUnit builds one StandInFixture before the first test here and disposes
''' it after the last.
''' </summary>
Public Class HugeIntegerTests
    Implements IClassFixture(Of StandInFixture)

    ' Thirty digits each, well past what Long holds.
    Private Const First As String = "123456789012345678901234567890"
    Private Const Second As String = "987654321098765432109876543210"
    ''' <summary>
    ''' First + Second: the lowest ten digits give 1234567890 + 9876543210 = 11111111100; keep
    ''' 1111111100, carry 1. Each higher block does the same plus the carry, giving 31 digits.
    ''' </summary>
    Private Const Sum As String = "1111111110111111111011111111100"

    ' My.Settings does not read a config file inside the test host, so each client is pointed at
    ' the stand-in through its Url.
    Private Shared Function StandInClient() As HugeInteger
        Dim client As New HugeInteger()
        ' Each client built here calls the local service, whatever default address it starts with.
        client.Url = StandInFixture.Url
        Return client
    End Function

    <Fact>
    Public Sub UrlChangeKeepsCredentialsWhenTheStartingAddressIsNotLocal()
        ' The test host reads no config, so the client starts at the setting's default, remote
        ' address, which counts as a credentials choice made by the caller.
        Dim client As New HugeInteger()
        ' The starting address is kept so it can be assigned back below.
        Dim remote As String = client.Url
        Assert.False(client.UseDefaultCredentials)
        client.Url = StandInFixture.Url
        ' Set through the base class, so the shadowing property never sees it.
        Dim protocol As SoapHttpClientProtocol = client
        protocol.UseDefaultCredentials = True
        client.Url = remote
        ' Assigning Url back to the remote address must leave the flag set through the base class
        ' untouched.
        Assert.True(protocol.UseDefaultCredentials)
        Assert.Equal(remote, protocol.Url)
    End Sub

    <Fact>
    Public Sub AddAndSubtractArePastSixtyFourBits()
        Dim client As HugeInteger = StandInClient()
        Assert.Equal(Sum, client.Add(First, Second))
        ' The service computes First − Second = −(987654321098765432109876543210 −
        ' 123456789012345678901234567890), so the sign is part of the answer string.
        Assert.Equal("-864197532086419753208641975320", client.Subtract(First, Second))
    End Sub

    <Fact>
    Public Sub ComparisonsOnLongNumbers()
        Dim client As HugeInteger = StandInClient()
        Assert.True(client.Bigger(Second, First))
        ' The service's comparisons are strict, so equal inputs give false for both Bigger and
        ' Smaller. The last check changes only the final digit.
        Assert.False(client.Bigger(First, First))
        Assert.True(client.Smaller(First, Second))
        Assert.False(client.Smaller(First, First))
        Assert.True(client.EqualTo(First, First))
        Assert.False(client.EqualTo(First, "123456789012345678901234567891"))
    End Sub

    <Fact>
    Public Sub BackgroundCallsRaiseTheirCompletedEvents()
        Dim client As HugeInteger = StandInClient()
        Dim added As AddCompletedEventArgs = Nothing
        Dim compared As SmallerCompletedEventArgs = Nothing
        ' The count reaches zero only after both handlers signal. Both calls run at once on one
        ' client and are told apart by their user states.
        Dim done As New CountdownEvent(2)
        AddHandler client.AddCompleted, Sub(ByVal sender As Object, ByVal e As AddCompletedEventArgs)
                                            added = e
                                            done.Signal()
                                        End Sub
        AddHandler client.SmallerCompleted, Sub(ByVal sender As Object, ByVal e As SmallerCompletedEventArgs)
                                                compared = e
                                                done.Signal()
                                            End Sub
        client.AddAsync(First, Second, "add")
        ' Second is the larger number, so Smaller(Second, First) is expected to report false.
        client.SmallerAsync(Second, First, "smaller")
        ' Waiting with a timeout makes a lost completion fail the test instead of hanging it.
        Assert.True(done.Wait(TimeSpan.FromSeconds(30)))
        Assert.Equal(Sum, added.Result)
        Assert.Equal("add", added.UserState)
        Assert.False(compared.Result)
        Assert.Equal("smaller", compared.UserState)
    End Sub

    <Fact>
    Public Sub CancelAsyncEndsACallThatIsStillWaiting()
        ' The kernel accepts the connection for this listener, and nothing ever answers it.
        Dim silent As New TcpListener(IPAddress.Loopback, 0)
        ' Port 0 lets the system pick a free port. The listener accepts the connection but never
        ' reads or replies, so the request stays pending until it is cancelled.
        silent.Start()
        Try
            Dim client As New HugeInteger()
            ' LocalEndpoint reports the chosen port only after Start.
            client.Url = "http://127.0.0.1:" & CType(silent.LocalEndpoint, IPEndPoint).Port & "/hugeinteger/hugeinteger.asmx"
            Dim cancelled As BiggerCompletedEventArgs = Nothing
            Dim done As New ManualResetEvent(False)
            AddHandler client.BiggerCompleted, Sub(ByVal sender As Object, ByVal e As BiggerCompletedEventArgs)
                                                   cancelled = e
                                                   done.Set()
                                               End Sub
            ' CancelAsync matches on this exact instance, so a fresh object identifies only this
            ' call.
            Dim state As New Object()
            client.BiggerAsync(First, Second, state)
            client.CancelAsync(state)
            Assert.True(done.WaitOne(TimeSpan.FromSeconds(30)))
            Assert.True(cancelled.Cancelled)
            Assert.Same(state, cancelled.UserState)
            ' A cancelled call has no result, and reading it throws instead of returning a value.
            Assert.Throws(Of InvalidOperationException)(Function() cancelled.Result)
        Finally
            silent.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub NonIntegersComeBackAsFaults()
        Dim client As HugeInteger = StandInClient()
        ' "12a" fails the service's TryParse, which allows only a leading sign. The service sends
        ' a fault whose faultstring quotes the input, and the blocking call raises it.
        Dim fault As SoapException = Assert.Throws(Of SoapException)(Function() client.Add("12a", First))
        Assert.Contains("12a", fault.Message)
        Dim refused As SubtractCompletedEventArgs = Nothing
        Dim done As New ManualResetEvent(False)
        AddHandler client.SubtractCompleted, Sub(ByVal sender As Object, ByVal e As SubtractCompletedEventArgs)
                                                 refused = e
                                                 done.Set()
                                             End Sub
        ' An empty string also fails to parse. On the background path nothing is thrown; the fault
        ' arrives in Error.
        client.SubtractAsync("", First, "empty")
        Assert.True(done.WaitOne(TimeSpan.FromSeconds(30)))
        Assert.IsType(Of SoapException)(refused.Error)
        ' Result wraps the stored error in TargetInvocationException rather than rethrowing the
        ' SoapException itself.
        Assert.Throws(Of TargetInvocationException)(Function() refused.Result)
    End Sub

    <Fact>
    Public Sub ExampleUsesTheEndpointItsConfigNames()
        ' Tests run from tests/bin/<Configuration>/net48; the example is built beside them.
        Dim output As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar))
        ' From tests/bin/<Configuration>/net48, four Parents up reach the folder holding both
        ' tests and example. output.Parent.Name supplies the same configuration name.
        Dim exe As String = Path.Combine(output.Parent.Parent.Parent.Parent.FullName, "example", "bin", output.Parent.Name, "net48", "Example.exe")
        ' The executable path is quoted in case it holds spaces; the digit-only arguments need no
        ' quoting.
        Dim start As New ProcessStartInfo("mono", """" & exe & """ " & First & " " & Second)
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        Using run As Process = Process.Start(start)
            ' All output is read before WaitForExit, so a full pipe cannot stall the child while
            ' the test waits on it.
            Dim printed As String = run.StandardOutput.ReadToEnd()
            run.WaitForExit()
            Assert.Equal(0, run.ExitCode)
            ' The example runs in its own process and reads its own App.config, so this passes
            ' only if that config names the fixture's Url.
            Assert.Contains("Endpoint: " & StandInFixture.Url, printed)
            Assert.Contains("Add: " & Sum, printed)
        End Using
    End Sub
End Class
