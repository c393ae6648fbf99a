' Stand-in for the HugeInteger web service (http://test.brirador.com/hugeinteger/hugeinteger.asmx),
' which can't be reached from here. It answers the five operations of the client in
' src/Reference.vb over SOAP 1.1, document/literal and wrapped, and computes them for real with
' System.Numerics.BigInteger. Nothing else of the real service is there.
Imports System.Globalization
Imports System.Net
Imports System.Numerics
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports System.Xml.Linq

Public Class HugeIntegerService
    Private Shared ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Shared ReadOnly Service As XNamespace = "http://www.brirador.com/"

    Private ReadOnly listener As New HttpListener()

    ' Set before the listener closes. Mono's HttpListener may still say IsListening then.
    Private stopped As Boolean

    ''' <summary>
    ''' The prefix ends in a slash, e.g. http://localhost:8765/hugeinteger/; the client then
    ''' calls hugeinteger.asmx below it.
    ''' </summary>
    Public Sub New(ByVal prefix As String)
        Me.listener.Prefixes.Add(prefix)
    End Sub

    Public Sub Start()
        Me.listener.Start()
        Dim serving As New Thread(AddressOf Me.Serve)
        serving.IsBackground = True
        serving.Start()
    End Sub

    Public Sub [Stop]()
        Me.stopped = True
        Me.listener.Close()
    End Sub

    Private Sub Serve()
        While Not Me.stopped
            Dim context As HttpListenerContext
            Try
                context = Me.listener.GetContext()
            Catch ex As Exception When Me.stopped
                ' Stop closed the listener while it waited.
                Return
            End Try
            Me.Answer(context)
        End While
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim operation As XElement = XDocument.Load(context.Request.InputStream).Root.Element(Soap + "Body").Elements().First()
        Dim name As String = operation.Name.LocalName
        Dim body As XElement
        Try
            Dim first As BigInteger = Parse(CType(operation.Element(Service + "first"), String))
            Dim second As BigInteger = Parse(CType(operation.Element(Service + "second"), String))
            Dim result As String
            Select Case name
                Case "Add"
                    result = BigInteger.Add(first, second).ToString(CultureInfo.InvariantCulture)
                Case "Subtract"
                    result = BigInteger.Subtract(first, second).ToString(CultureInfo.InvariantCulture)
                Case "Bigger"
                    result = XmlConvert.ToString(first > second)
                Case "Smaller"
                    result = XmlConvert.ToString(first < second)
                Case "EqualTo"
                    result = XmlConvert.ToString(first = second)
                Case Else
                    Throw New FormatException("Unknown operation " & name & ".")
            End Select
            body = New XElement(Service + (name & "Response"), New XElement(Service + (name & "Result"), result))
            context.Response.StatusCode = 200
        Catch ex As FormatException
            ' A SOAP 1.1 fault travels with status 500. The detail element marks a fault of the
            ' body, not of a header: without it the client raises SoapHeaderException.
            body = New XElement(Soap + "Fault", New XElement("faultcode", "soap:Client"), New XElement("faultstring", ex.Message), New XElement("detail"))
            context.Response.StatusCode = 500
        End Try
        Dim envelope As New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "soap", Soap), New XElement(Soap + "Body", body))
        Dim reply() As Byte = New UTF8Encoding(False).GetBytes(envelope.ToString(SaveOptions.DisableFormatting))
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.ContentLength64 = reply.Length
        context.Response.OutputStream.Write(reply, 0, reply.Length)
        context.Response.Close()
    End Sub

    Private Shared Function Parse(ByVal value As String) As BigInteger
        Dim number As BigInteger = BigInteger.Zero
        If Not BigInteger.TryParse(value, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, number) Then
            Throw New FormatException("'" & value & "' is not an integer.")
        End If
        Return number
    End Function
End Class

Module Program
    Sub Main(ByVal args() As String)
        Dim prefix As String = If(args.Length > 0, args(0), "http://localhost:8765/hugeinteger/")
        Dim service As New HugeIntegerService(prefix)
        service.Start()
        Console.WriteLine("Serving " & prefix & "hugeinteger.asmx; press Enter to stop.")
        Console.ReadLine()
        service.Stop()
    End Sub
End Module
