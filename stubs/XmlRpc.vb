' STAND-IN for the XML-RPC client library CookComputing.XmlRpc, which no package registry serves
' here. A small working client written from Sync's calls alone: XmlRpcProxyGen.Create builds a proxy
' for an interface, and each method marked XmlRpcMethod is sent as a methodCall by HTTP POST.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Globalization
Imports System.Net
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Xml

Namespace CookComputing.XmlRpc

    ''' <summary>Default endpoint of an interface's calls.</summary>
    <AttributeUsage(AttributeTargets.Interface)>
    Public Class XmlRpcUrlAttribute
        Inherits Attribute
        Public ReadOnly Uri As String
        Public Sub New(strUri As String)
            Uri = strUri
        End Sub
    End Class

    ''' <summary>Name of the remote method a member calls.</summary>
    <AttributeUsage(AttributeTargets.Method)>
    Public Class XmlRpcMethodAttribute
        Inherits Attribute
        Public ReadOnly Method As String
        Public Sub New(strMethod As String)
            Method = strMethod
        End Sub
    End Class

    Public Interface IXmlRpcProxy
        Property Credentials As ICredentials
        Property Url As String
    End Interface

    ''' <summary>An XML-RPC struct, keyed by member name.</summary>
    Public Class XmlRpcStruct
        Inherits Hashtable
    End Class

    ''' <summary>Writes each request and response of an attached proxy to the trace output.</summary>
    Public Class XmlRpcTracer
        Public Sub Attach(proxy As Object)
            CType(RemotingServices.GetRealProxy(proxy), XmlRpcClientProxy).Tracer = Me
        End Sub

        Friend Sub Trace(strWhat As String, strXml As String)
            Diagnostics.Trace.WriteLine(strWhat & ": " & strXml)
        End Sub
    End Class

    Public Class XmlRpcProxyGen
        Public Shared Function Create(itf As Type) As Object
            Return New XmlRpcClientProxy(itf).GetTransparentProxy()
        End Function
    End Class

    Friend Class XmlRpcClientProxy
        Inherits RealProxy

        Friend Tracer As XmlRpcTracer
        Private oCredentials As ICredentials
        Private strUrl As String

        Public Sub New(itf As Type)
            MyBase.New(itf)
            Dim attr As XmlRpcUrlAttribute = CType(Attribute.GetCustomAttribute(itf, GetType(XmlRpcUrlAttribute)), XmlRpcUrlAttribute)
            If attr IsNot Nothing Then strUrl = attr.Uri
        End Sub

        Public Overrides Function Invoke(msg As IMessage) As IMessage
            Dim mcall As IMethodCallMessage = CType(msg, IMethodCallMessage)
            Try
                Dim oResult As Object = Nothing
                Select Case mcall.MethodName
                    Case "get_Url" : oResult = strUrl
                    Case "set_Url" : strUrl = CStr(mcall.Args(0))
                    Case "get_Credentials" : oResult = oCredentials
                    Case "set_Credentials" : oCredentials = CType(mcall.Args(0), ICredentials)
                    Case Else
                        Dim attr As XmlRpcMethodAttribute = CType(Attribute.GetCustomAttribute(mcall.MethodBase, GetType(XmlRpcMethodAttribute)), XmlRpcMethodAttribute)
                        oResult = CallRemote(attr.Method, mcall.Args)
                End Select
                ' The result goes back as read: an Object array, an XmlRpcStruct or a plain value.
                ' XML-RPC.NET instead converts it to the interface method's declared return type
                ' and throws a type mismatch when it can't.
                Return New ReturnMessage(oResult, Nothing, 0, mcall.LogicalCallContext, mcall)
            Catch ex As Exception
                Return New ReturnMessage(ex, mcall)
            End Try
        End Function

        Private Function CallRemote(strMethod As String, args As Object()) As Object
            Dim sb As New Text.StringBuilder("<?xml version=""1.0""?><methodCall><methodName>")
            sb.Append(System.Security.SecurityElement.Escape(strMethod)).Append("</methodName><params>")
            For Each arg As Object In args
                ' Every argument is sent as a string through CStr. XML-RPC.NET encodes each
                ' argument by its .NET type (Integer as i4, Boolean as boolean, structs and arrays
                ' as such).
                sb.Append("<param><value><string>").Append(System.Security.SecurityElement.Escape(CStr(arg))).Append("</string></value></param>")
            Next
            sb.Append("</params></methodCall>")
            If Tracer IsNot Nothing Then Tracer.Trace("REQUEST", sb.ToString())

            Dim request As HttpWebRequest = CType(WebRequest.Create(strUrl), HttpWebRequest)
            request.Method = "POST"
            request.ContentType = "text/xml"
            request.Credentials = oCredentials
            Dim body As Byte() = Text.Encoding.UTF8.GetBytes(sb.ToString())
            Using stream As IO.Stream = request.GetRequestStream()
                stream.Write(body, 0, body.Length)
            End Using

            Dim doc As New XmlDocument()
            Using response As WebResponse = request.GetResponse()
                Using reader As New IO.StreamReader(response.GetResponseStream())
                    Dim strXml As String = reader.ReadToEnd()
                    If Tracer IsNot Nothing Then Tracer.Trace("RESPONSE", strXml)
                    doc.LoadXml(strXml)
                End Using
            End Using

            Dim fault As XmlNode = doc.SelectSingleNode("/methodResponse/fault/value")
            If fault IsNot Nothing Then
                Dim st As XmlRpcStruct = CType(ReadValue(fault), XmlRpcStruct)
                ' The fault is thrown as a plain Exception. XML-RPC.NET throws
                ' XmlRpcFaultException, which carries FaultCode and FaultString.
                Throw New Exception("XML-RPC fault " & CStr(st("faultCode")) & ": " & CStr(st("faultString")))
            End If
            Return ReadValue(doc.SelectSingleNode("/methodResponse/params/param/value"))
        End Function

        Private Function ReadValue(value As XmlNode) As Object
            Dim typed As XmlNode = Nothing
            For Each child As XmlNode In value.ChildNodes
                If child.NodeType = XmlNodeType.Element Then
                    typed = child
                    Exit For
                End If
            Next
            If typed Is Nothing Then Return value.InnerText

            Select Case typed.Name
                Case "array"
                    Dim items As New List(Of Object)
                    For Each item As XmlNode In typed.SelectNodes("data/value")
                        items.Add(ReadValue(item))
                    Next
                    Return items.ToArray()
                Case "struct"
                    Dim st As New XmlRpcStruct()
                    For Each member As XmlNode In typed.SelectNodes("member")
                        st(member.SelectSingleNode("name").InnerText) = ReadValue(member.SelectSingleNode("value"))
                    Next
                    Return st
                Case "boolean"
                    Return typed.InnerText.Trim() = "1"
                Case "int", "i4"
                    Return Integer.Parse(typed.InnerText.Trim(), CultureInfo.InvariantCulture)
                Case "double"
                    Return Double.Parse(typed.InnerText.Trim(), CultureInfo.InvariantCulture)
                Case "dateTime.iso8601"
                    Return DateTime.ParseExact(typed.InnerText.Trim(), "yyyyMMdd'T'HH:mm:ss", CultureInfo.InvariantCulture)
                Case "nil"
                    Return DBNull.Value
                ' A base64 value comes back here as its text. XML-RPC.NET decodes it into a Byte
                ' array.
                Case Else
                    Return typed.InnerText
            End Select
        End Function
    End Class
End Namespace
