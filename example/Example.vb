' Shows the HugeInteger client in use. Its endpoint comes from this program's App.config.
Imports System.Threading
Imports System.Web.Services.Protocols
Imports HugeIntegerForWindows.com.brirador.test

Module Example
    Function Main(ByVal args() As String) As Integer
        ' Exactly two arguments are required; any other count prints the usage line and returns 1,
        ' the same exit code as a refused input, so a caller can only tell success (0) from
        ' failure.
        If args.Length <> 2 Then
            Console.WriteLine("Usage: Example.exe <first integer> <second integer>")
            Return 1
        End If
        Dim first As String = args(0)
        Dim second As String = args(1)
        Dim client As New HugeInteger()
        ' This prints the address the client starts with, before any call;
        ' ExampleUsesTheEndpointItsConfigNames looks for this line in the output.
        Console.WriteLine("Endpoint: " & client.Url)
        Try
            ' Each call blocks until its reply arrives. A non-integer argument comes back as a
            ' SoapException, so the remaining calls are skipped and the catch below runs.
            Console.WriteLine("Add: " & client.Add(first, second))
            Console.WriteLine("Subtract: " & client.Subtract(first, second))
            Console.WriteLine("Bigger: " & client.Bigger(first, second))
            Console.WriteLine("Smaller: " & client.Smaller(first, second))
            Console.WriteLine("EqualTo: " & client.EqualTo(first, second))
            ' The completed event comes on another thread; wait for it before the program ends.
            Dim completed As AddCompletedEventArgs = Nothing
            ' The event starts unset, so WaitOne below blocks until the handler runs.
            Dim done As New ManualResetEvent(False)
            AddHandler client.AddCompleted, Sub(ByVal sender As Object, ByVal e As AddCompletedEventArgs)
                                                completed = e
                                                done.Set()
                                            End Sub
            ' The handler is attached before the call starts, so the completion cannot arrive with
            ' nobody listening.
            client.AddAsync(first, second)
            done.WaitOne()
            If completed.Error IsNot Nothing Then
                ' Reading Result on a failed call throws TargetInvocationException instead, as
                ' NonIntegersComeBackAsFaults shows; rethrowing Error sends a fault to the same
                ' catch as the blocking calls.
                Throw completed.Error
            End If
            Console.WriteLine("AddAsync: " & completed.Result)
        Catch ex As SoapException
            Console.WriteLine("The service refused the input: " & ex.Message)
            Return 1
        End Try
        Return 0
    End Function
End Module
