' Calls two remote XML-RPC methods and turns their loosely typed replies into the program's data
' objects: a list of hosting accounts, and a mail configuration with enabled and disabled apps and
' the newest client version. Each function checks the network, enables TLS 1.0 to 1.2, builds a
' proxy from an interface declared below, and points it at a URL built from the XmlRpcHost
' setting. Option Strict is off because the replies are read through late binding on Object. Every
' failure ends in Nothing.
Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict Off

Imports CookComputing.XmlRpc
Imports Sync.Configuration

Imports Sync.Data
Imports Sync.Configuration.Syncronice
Imports System.Net

Namespace XmlRpc
    Public Module XmlRpc

#Region "importarHostings"
        ''' <summary>
        ''' Returns Nothing when the network is down, when the server answers a Boolean, or on any
        ''' exception; otherwise returns one FTPDH InfoHosting per distinct account.
        ''' </summary>
        Public Function GetHostings(strUser As String, strPassWord As String) As List(Of Data.InfoHosting)
            Try
                If Not My.Computer.Network.IsAvailable Then
                    Return Nothing
                End If
                ' SecurityProtocol is process-wide, so this also changes the TLS versions for
                ' every other connection the program opens.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or
                                                 SecurityProtocolType.Tls11 Or
                                                 SecurityProtocolType.Tls12

                Dim proxy As GetHostingsItf = DirectCast(XmlRpcProxyGen.Create(GetType(GetHostingsItf)), GetHostingsItf)
                ' Overrides the XmlRpcUrl attribute address, so the XmlRpcHost setting decides
                ' which server is called.
                proxy.Url = My.Settings.Default.XmlRpcHost & "/special/dhRpc/interface.php"

                Dim retorno As [Object] = proxy.GetValues(strUser, strPassWord)
                ' The Boolean check must come first, because the late-bound Length and indexing
                ' below only work on an array.
                If retorno.GetType() Is GetType(Boolean) Then
                    Return Nothing
                End If

                Dim datos As New List(Of Data.InfoHosting)
                Dim t As XmlRpcStruct

                ' Each element must be a struct with user, passwd and host; if a cast fails, the
                ' whole call falls into the generic Catch and returns Nothing.
                For i As Integer = 0 To retorno.Length - 1
                    t = DirectCast(retorno(i), XmlRpcStruct)
                    Dim h As New Data.InfoHosting(CType(t("user"), String),
                                                  CType(t("passwd"), String),
                                                  CType(t("host"), String),
                                                  Data.InfoHosting.ProtocolType.FTPDH)
                    ' Two structs with the same host, user and password give one entry; the same
                    ' host with a different user gives two.
                    If CanAddTo(datos, h) Then datos.Add(h)
                Next i

                Return datos
            Catch exw As WebException
                MsgBox("No se ha podido establecer la conexión con sytaTro." & vbNewLine &
                       "Compruebe que tiene conexión a internet y vuelva a intentarlo.",
                       MsgBoxStyle.Exclamation)
                Return Nothing
            Catch ex As Threading.ThreadAbortException
                Return Nothing
            Catch ex As Exception
                Console.WriteLine("No se ha podido obtener la lista de hostings contratados con sytaTro," & vbNewLine &
                                  "ya que se ha producido el siguiente error: (" & ex.GetType().ToString() & ")" & vbNewLine & ex.Message)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Compares host, user and password by ordinal comparison (Option Compare Binary); the
        ''' linear scan makes building the list quadratic in its size.
        ''' </summary>
        Private Function CanAddTo(lHostings As List(Of Data.InfoHosting), ih As InfoHosting) As Boolean
            For Each h As InfoHosting In lHostings
                If (h.HostRemoto = ih.HostRemoto AndAlso h.User = ih.User AndAlso h.PassWord = ih.PassWord) Then
                    Return False
                End If
            Next
            Return True
        End Function
#End Region

#Region "ConfiguracionCorreoPlus"
        ''' <summary>
        ''' Unlike GetHostings, authenticates with HTTP credentials and sends the instance plus a
        ''' fixed app identifier; the result pairs the caller's credentials with the server's
        ''' remoteUrl.
        ''' </summary>
        Public Function GetCorreoPlusConfig(strUser As String, strPassWord As String, strInstance As String) As Data.InfoCorreoPlus
            Try
                If Not My.Computer.Network.IsAvailable Then
                    Return Nothing
                End If
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls Or
                                                 SecurityProtocolType.Tls11 Or
                                                 SecurityProtocolType.Tls12

                Dim proxy As GetCorreoPlusItf = DirectCast(XmlRpcProxyGen.Create(GetType(GetCorreoPlusItf)), GetCorreoPlusItf)
                proxy.Url = My.Settings.Default.XmlRpcHost & "/special/api.php"

                Dim tracer As XmlRpcTracer = New XmlRpcTracer

                tracer.Attach(proxy)

                proxy.Credentials = New NetworkCredential(strUser, strPassWord)

                Dim retorno As [Object] = proxy.GetValues(strInstance, "CorreoPlusDesktop")
                If retorno.GetType() Is GetType(Boolean) Then
                    '' El servidor devuelve false en el caso de que la IP de la aplicación no haya sido
                    '' autorizada previamente.
                    Return Nothing
                End If
                ' A non-empty errors array becomes one exception whose message joins the "code -
                ' message" pairs with " / ", for example "7 - A / 9 - B"; the generic Catch logs
                ' it.
                If retorno.item("errors") IsNot Nothing Then
                    If retorno.item("errors").length > 0 Then
                        Dim tErrores As New List(Of String)
                        For Each t As Object In retorno.item("errors")
                            tErrores.Add(t.item("code") & " - " & t.item("message"))
                        Next
                        Throw New Exception(String.Join(" / ", tErrores.ToArray))
                    End If
                End If
                ' A missing data or remoteUrl makes this late-bound access throw, which returns
                ' Nothing.
                Dim infoCorreo As New Data.InfoCorreoPlus(strUser, strPassWord, retorno.item("data").Item("remoteUrl"))

                ' obtenemos las aplicaciones activas:
                If retorno.item("data").item("apps").item("enabled") IsNot Nothing Then
                    ' Errors while copying enabled apps are swallowed, so the apps added before
                    ' the failure stay; each value is stored as a pair keyed "config".
                    Try
                        For Each key As String In retorno.item("data").item("apps").item("enabled").keys
                            infoCorreo.EnabledApss.Add(key, New KeyValuePair(Of String, Object)("config", retorno.item("data").item("apps").item("enabled").item(key)))
                        Next
                    Catch ex As Exception

                    End Try

                End If
                If retorno.item("data").item("apps").item("disabled") IsNot Nothing Then
                    ' Iterates the disabled collection itself rather than its keys, and gives each
                    ' entry an empty pair; errors here are not caught locally.
                    For Each key As String In retorno.item("data").item("apps").item("disabled")
                        infoCorreo.DisabledApss.Add(key, New KeyValuePair(Of String, Object))
                    Next
                End If

                ' obtenemos las versiones y el nivel de actualizaciones
                If retorno.item("data").item("appClient") IsNot Nothing Then
                    infoCorreo.LastApp.Version = retorno.item("data").item("appClient").item("version")
                    infoCorreo.LastApp.SetLevel(retorno.item("data").item("appClient").item("authLevel"))
                    ' DBNull notes or url become Nothing so that callers only have to test for
                    ' Nothing.
                    If TypeOf retorno.item("data").item("appClient").item("notes") Is DBNull Then
                        infoCorreo.LastApp.Notes = Nothing
                    Else
                        infoCorreo.LastApp.Notes = retorno.item("data").item("appClient").item("notes")
                    End If
                    If TypeOf retorno.item("data").item("appClient").item("url") Is DBNull Then
                        infoCorreo.LastApp.URL = Nothing
                    Else
                        infoCorreo.LastApp.URL = retorno.item("data").item("appClient").item("url")
                    End If
                End If

                Return infoCorreo
            Catch exw As WebException
                MsgBox("No se ha podido establecer la conexión con Correo Plus." & vbNewLine &
                       "Compruebe que tiene conexión a internet y vuelva a intentarlo.",
                       MsgBoxStyle.Exclamation)
                Return Nothing
            Catch ex As Threading.ThreadAbortException
                Return Nothing
            Catch ex As Exception
                Console.WriteLine("No se ha podido obtener la configuración de tu Correo Plus," & vbNewLine &
                                  "ya que se ha producido el siguiente error: (" & ex.GetType().ToString() & ")" & vbNewLine & ex.Message)
                Return Nothing
            End Try
        End Function

#End Region

    End Module

    ''' <summary>
    ''' This URL is only a default; GetCorreoPlusConfig overwrites proxy.Url before calling.
    ''' </summary>
    <XmlRpcUrl("https://sytatro.com/special/api.php")>
    Public Interface GetCorreoPlusItf
        Inherits IXmlRpcProxy

        <XmlRpcMethod("Ia_Cloudsuite_Config_Get")>
        Function GetValues(strInstance As String, strApp As String) As [Object]
    End Interface

    <XmlRpcUrl("https://sytatro.com/special/dhRpc/interface.php")>
    Public Interface GetHostingsItf
        Inherits IXmlRpcProxy

        ''' <summary>
        ''' The reply is either an array of structs or a Boolean, and GetHostings handles both.
        ''' </summary>
        <XmlRpcMethod("getFtpsHostings")>
        Function GetValues(strName As String, strPassword As String) As [Object]
    End Interface

End Namespace
