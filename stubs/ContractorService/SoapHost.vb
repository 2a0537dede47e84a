' Stand-in for the contractor DTA web service, the endpoint of 002_LorvaNor's ContractorService:
' a SOAP 1.1 host on 127.0.0.1. It reads each request body with serializers built from the
' client's own method signatures, refuses a wrong AuthenticationHeader with a header fault, and
' answers from ContractorModel (its errors as a SOAP fault with a detail element).
Public Class SoapHost
    Private Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly listener As New HttpListener()
    Private ReadOnly model As New ContractorModel()
    Private ReadOnly userName, password As String
    Private ReadOnly operations As New Dictionary(Of String, Operation)

    Private Class Operation
        Public Method As MethodInfo
        Public Request, Response As XmlSerializer
    End Class

    Public Sub New(ByVal port As Integer, ByVal userName As String, ByVal password As String)
        Me.userName = userName
        Me.password = password
        For Each m In GetType(Global.LorvaNor.ContractorService).GetMethods()
            Dim a = CType(System.Attribute.GetCustomAttribute(m, GetType(SoapDocumentMethodAttribute)), SoapDocumentMethodAttribute)
            If a Is Nothing Then Continue For
            Dim req = m.GetParameters().Select(Function(p) New XmlReflectionMember With {.MemberName = p.Name, .MemberType = p.ParameterType, .XmlAttributes = New XmlAttributes(p)}).ToArray()
            Dim res = {New XmlReflectionMember With {.MemberName = m.Name & "Result", .MemberType = m.ReturnType, .XmlAttributes = New XmlAttributes(m.ReturnTypeCustomAttributes)}}
            Dim importer As New XmlReflectionImporter()
            Dim s = XmlSerializer.FromMappings({importer.ImportMembersMapping(a.RequestElementName, a.RequestNamespace, req, True),
                                                importer.ImportMembersMapping(m.Name & "Response", a.ResponseNamespace, res, True)})
            operations(a.RequestElementName) = New Operation With {.Method = GetType(ContractorModel).GetMethod(m.Name), .Request = s(0), .Response = s(1)}
        Next
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
    End Sub

    Public Sub Start()
        listener.Start()
        Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Serve()
        Do
            Dim ctx As HttpListenerContext
            Try
                ctx = listener.GetContext()
            Catch ex As Exception
                Return
            End Try
            Answer(ctx)
        Loop
    End Sub

    Private Sub Answer(ByVal ctx As HttpListenerContext)
        Dim body As String
        Try
            Dim doc As New XmlDocument()
            doc.Load(ctx.Request.InputStream)
            Dim ns As New XmlNamespaceManager(doc.NameTable)
            ns.AddNamespace("s", SoapNs)
            Dim request = doc.SelectSingleNode("/s:Envelope/s:Body/*", ns)
            Dim op As Operation = Nothing
            If request Is Nothing OrElse Not operations.TryGetValue(request.LocalName, op) Then Throw New SoapException("Unknown operation", SoapException.ClientFaultCode)
            Dim h = doc.SelectSingleNode("/s:Envelope/s:Header/*[local-name()='AuthenticationHeader']", ns)
            Dim auth = If(h Is Nothing, Nothing, CType(New XmlSerializer(GetType(AuthenticationHeader)).Deserialize(New XmlNodeReader(h)), AuthenticationHeader))
            If auth Is Nothing OrElse auth.UserName <> userName OrElse auth.Password <> password Then Throw New SoapHeaderException("Authentication failed", SoapException.ClientFaultCode)
            Dim args = CType(op.Request.Deserialize(New XmlNodeReader(request)), Object())
            Dim result As Object
            SyncLock model
                model.Header = auth
                result = op.Method.Invoke(model, args)
            End SyncLock
            Dim sb As New Text.StringBuilder()
            Using w = XmlWriter.Create(sb, New XmlWriterSettings With {.OmitXmlDeclaration = True})
                op.Response.Serialize(w, New Object() {result})
            End Using
            body = sb.ToString()
        Catch ex As Exception
            Dim e = If(TypeOf ex Is TargetInvocationException, ex.InnerException, ex)
            body = "<soap:Fault><faultcode>soap:" & If(TypeOf e Is SoapException, "Client", "Server") & "</faultcode><faultstring>" &
                   Security.SecurityElement.Escape(e.Message) & "</faultstring>" & If(TypeOf e Is SoapHeaderException, "", "<detail/>") & "</soap:Fault>"
            ctx.Response.StatusCode = 500
        End Try
        Dim bytes = Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & SoapNs & """><soap:Body>" & body & "</soap:Body></soap:Envelope>")
        ctx.Response.ContentType = "text/xml; charset=utf-8"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
        ctx.Response.Close()
    End Sub
End Class

Module Program
    ' ContractorService.exe [port [user [password]]]; defaults 8088, demo, demo.
    Sub Main(ByVal args As String())
        Dim port = If(args.Length > 0, CInt(args(0)), 8088)
        Dim host As New SoapHost(port, If(args.Length > 1, args(1), "demo"), If(args.Length > 2, args(2), "demo"))
        host.Start()
        Console.WriteLine("ContractorService stand-in on http://127.0.0.1:" & port & "/")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub
End Module
