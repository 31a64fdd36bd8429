' STAND-IN for the provider's XML-RPC API, a sign-in and account service that is not rebuilt. It serves
' the two calls of Sync's XmlRpc.vb on 127.0.0.1 from an accounts data file (stubs/accounts.xml):
'   /special/api.php               Ia_Cloudsuite_Config_Get(instance, app), user and password as HTTP Basic
'   /special/dhRpc/interface.php   getFtpsHostings(user, password)
' Usage: mono ApiServer.exe PORT ACCOUNTS.xml
Module Program
    Private accounts As New XmlDocument()

    Sub Main(args As String())
        accounts.Load(args(1))
        Dim listener As New Net.HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("API stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim ctx As Net.HttpListenerContext = listener.GetContext()
            Try
                Answer(ctx)
            Catch ex As Exception
                Console.WriteLine(ex.ToString())
                ctx.Response.StatusCode = 500
            End Try
            ctx.Response.Close()
        Loop
    End Sub

    Private Sub Answer(ctx As Net.HttpListenerContext)
        Dim request As New XmlDocument()
        request.Load(ctx.Request.InputStream)
        Dim strMethod As String = request.SelectSingleNode("/methodCall/methodName").InnerText
        Dim params As New List(Of String)
        For Each value As XmlNode In request.SelectNodes("/methodCall/params/param/value")
            params.Add(value.InnerText)
        Next

        Dim result As Object
        Select Case ctx.Request.Url.AbsolutePath & "#" & strMethod
            Case "/special/api.php#Ia_Cloudsuite_Config_Get"
                Dim strAuth As String = ctx.Request.Headers("Authorization")
                If strAuth Is Nothing OrElse Not strAuth.StartsWith("Basic ") Then
                    ctx.Response.StatusCode = 401
                    ctx.Response.AddHeader("WWW-Authenticate", "Basic realm=""api""")
                    Return
                End If
                Dim userPass As String() = Text.Encoding.UTF8.GetString(Convert.FromBase64String(strAuth.Substring(6))).Split(New Char() {":"c}, 2)
                result = GetConfig(params(0), userPass(0), userPass(1))
            Case "/special/dhRpc/interface.php#getFtpsHostings"
                result = GetHostings(params(0), params(1))
            Case Else
                result = Nothing
        End Select

        Dim settings As New XmlWriterSettings()
        settings.Encoding = New Text.UTF8Encoding(False)
        ctx.Response.ContentType = "text/xml"
        Using w As XmlWriter = XmlWriter.Create(ctx.Response.OutputStream, settings)
            w.WriteStartElement("methodResponse")
            If result Is Nothing Then
                w.WriteStartElement("fault")
                WriteValue(w, Struct("faultCode", 404, "faultString", "Unknown method " & strMethod))
            Else
                w.WriteStartElement("params")
                w.WriteStartElement("param")
                WriteValue(w, result)
                w.WriteEndElement()
            End If
            w.WriteEndElement()
            w.WriteEndElement()
        End Using
    End Sub

    Private Function GetConfig(strInstance As String, strUser As String, strPassword As String) As Object
        Dim bInstance As Boolean = False
        For Each acc As XmlElement In accounts.DocumentElement.SelectNodes("account")
            If acc.GetAttribute("instance") <> strInstance Then Continue For
            bInstance = True
            If acc.GetAttribute("user") <> strUser OrElse acc.GetAttribute("password") <> strPassword Then Continue For

            Dim enabled As New Dictionary(Of String, Object)
            For Each app As XmlElement In acc.SelectNodes("enabled")
                enabled(app.GetAttribute("name")) = app.GetAttribute("config")
            Next
            Dim disabled As New List(Of Object)
            For Each app As XmlElement In acc.SelectNodes("disabled")
                disabled.Add(app.GetAttribute("name"))
            Next
            Dim client As XmlElement = CType(acc.SelectSingleNode("appClient"), XmlElement)
            Return Struct("errors", New Object() {},
                          "data", Struct("remoteUrl", acc.GetAttribute("remoteUrl"),
                                         "apps", Struct("enabled", enabled, "disabled", disabled.ToArray()),
                                         "appClient", Struct("version", client.GetAttribute("version"),
                                                             "authLevel", client.GetAttribute("authLevel"),
                                                             "notes", OrNil(client, "notes"),
                                                             "url", OrNil(client, "url"))))
        Next
        If Not bInstance Then Return False
        Return Struct("errors", New Object() {Struct("code", 401, "message", "Usuario o contraseña incorrectos")})
    End Function

    Private Function GetHostings(strUser As String, strPassword As String) As Object
        For Each acc As XmlElement In accounts.DocumentElement.SelectNodes("account")
            If acc.GetAttribute("user") = strUser AndAlso acc.GetAttribute("password") = strPassword Then
                Dim hostings As New List(Of Object)
                For Each h As XmlElement In acc.SelectNodes("hosting")
                    hostings.Add(Struct("host", h.GetAttribute("host"), "user", h.GetAttribute("user"), "passwd", h.GetAttribute("passwd")))
                Next
                Return hostings.ToArray()
            End If
        Next
        Return False
    End Function

    Private Function OrNil(el As XmlElement, strName As String) As Object
        If el.HasAttribute(strName) Then Return el.GetAttribute(strName)
        Return DBNull.Value
    End Function

    Private Function Struct(ParamArray namesAndValues As Object()) As Dictionary(Of String, Object)
        Dim st As New Dictionary(Of String, Object)
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            st(CStr(namesAndValues(i))) = namesAndValues(i + 1)
        Next
        Return st
    End Function

    Private Sub WriteValue(w As XmlWriter, value As Object)
        w.WriteStartElement("value")
        If TypeOf value Is DBNull Then
            w.WriteStartElement("nil")
            w.WriteEndElement()
        ElseIf TypeOf value Is Boolean Then
            w.WriteElementString("boolean", If(CBool(value), "1", "0"))
        ElseIf TypeOf value Is Integer Then
            w.WriteElementString("int", CStr(value))
        ElseIf TypeOf value Is Dictionary(Of String, Object) Then
            w.WriteStartElement("struct")
            For Each member As KeyValuePair(Of String, Object) In CType(value, Dictionary(Of String, Object))
                w.WriteStartElement("member")
                w.WriteElementString("name", member.Key)
                WriteValue(w, member.Value)
                w.WriteEndElement()
            Next
            w.WriteEndElement()
        ElseIf TypeOf value Is Object() Then
            w.WriteStartElement("array")
            w.WriteStartElement("data")
            For Each item As Object In CType(value, Object())
                WriteValue(w, item)
            Next
            w.WriteEndElement()
            w.WriteEndElement()
        Else
            w.WriteElementString("string", CStr(value))
        End If
        w.WriteEndElement()
    End Sub
End Module
