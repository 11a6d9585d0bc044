Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web.Script.Serialization

Namespace vVM

    ''' <summary>An error answer of the vSphere server (HTTP status and the API's error_type).</summary>
    Friend Class VSphereApiException
        Inherits VEException

        ''' <summary>
        ''' StatusCode holds the HTTP status and ErrorType the API's error_type, which is Nothing
        ''' when the error answer carried none.
        ''' </summary>
        Public Sub New(ByVal statusCode As Integer, ByVal errorType As String, ByVal message As String)
            MyBase.New(message)
            Me.StatusCode = statusCode
            Me.ErrorType = errorType
        End Sub

        Public ReadOnly Property StatusCode As Integer
        Public ReadOnly Property ErrorType As String
    End Class

    ''' <summary>
    ''' JSON over HTTP to the vSphere Automation API (/api) of a vCenter or ESX server. An address
    ''' without a scheme is reached by https.
    ''' </summary>
    Friend Class VSphereRestClient
        ''' <summary>
        ''' Base URL without a trailing slash; every path the connector passes starts with one.
        ''' </summary>
        Private ReadOnly m_BaseUrl As String
        Private ReadOnly m_Json As New JavaScriptSerializer()
        ''' <summary>
        ''' Session token sent with each request once Login succeeded; it is Nothing before login
        ''' and after logout.
        ''' </summary>
        Private m_Session As String

        Public Sub New(ByVal serverAddress As String)
            ' An address without a scheme gets https in front, and trailing slashes are cut so
            ' paths can be appended directly.
            m_BaseUrl = If(serverAddress.Contains("://"), serverAddress, "https://" & serverAddress).TrimEnd("/"c)
        End Sub

        Public ReadOnly Property BaseUrl As String
            Get
                Return m_BaseUrl
            End Get
        End Property

        ''' <summary>Opens a session; a refused user or password throws.</summary>
        Public Sub Login(ByVal userName As String, ByVal password As String)
            ' The old token is cleared first, so the login request carries only the Basic header.
            ' The answer, a JSON string, becomes the new token.
            m_Session = Nothing
            Dim basic As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(userName & ":" & password))
            m_Session = CStr(Send("POST", "/api/session", Nothing, "Basic " & basic))
        End Sub

        Public Sub Logout()
            Send("DELETE", "/api/session", Nothing, Nothing)
            ' The token is cleared only after the DELETE succeeds; a failed logout throws and
            ' leaves it set.
            m_Session = Nothing
        End Sub

        ''' <summary>The answer as read: an object is a Dictionary, a list an Object().</summary>
        Public Function GetValue(ByVal path As String) As Object
            Return Send("GET", path, Nothing, Nothing)
        End Function

        ''' <summary>
        ''' A list answer makes the cast throw; an empty answer gives Nothing.
        ''' </summary>
        Public Function GetObject(ByVal path As String) As Dictionary(Of String, Object)
            Return DirectCast(GetValue(path), Dictionary(Of String, Object))
        End Function

        Public Function GetList(ByVal path As String) As IEnumerable(Of Dictionary(Of String, Object))
            ' JavaScriptSerializer turns a JSON array into Object(), whose items are cast one by
            ' one as the caller enumerates.
            Return DirectCast(GetValue(path), Object()).Cast(Of Dictionary(Of String, Object))()
        End Function

        Public Function Post(ByVal path As String, Optional ByVal body As Object = Nothing) As Object
            Return Send("POST", path, body, Nothing)
        End Function

        Private Function Send(ByVal method As String, ByVal path As String, ByVal body As Object, ByVal authorization As String) As Object
            Dim request As HttpWebRequest = DirectCast(WebRequest.Create(m_BaseUrl & path), HttpWebRequest)
            request.Method = method
            request.Accept = "application/json"
            If authorization IsNot Nothing Then request.Headers("Authorization") = authorization
            If m_Session IsNot Nothing Then request.Headers("vmware-api-session-id") = m_Session
            ' Every POST gets a JSON content type and a length, zero when there is no body, so
            ' actions without a body still send a complete request.
            If body IsNot Nothing OrElse method = "POST" Then
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(If(body Is Nothing, String.Empty, m_Json.Serialize(body)))
                request.ContentType = "application/json"
                request.ContentLength = bytes.Length
                Using stream As Stream = request.GetRequestStream()
                    stream.Write(bytes, 0, bytes.Length)
                End Using
            End If
            ' Only failures that carry an HTTP answer are translated; errors such as an
            ' unreachable host leave as WebException.
            Try
                Using response As WebResponse = request.GetResponse()
                    Return ReadJson(response)
                End Using
            Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse
                Using response As HttpWebResponse = DirectCast(ex.Response, HttpWebResponse)
                    Dim answer As Dictionary(Of String, Object) = TryCast(ReadJson(response), Dictionary(Of String, Object))
                    Dim errorType As String = Nothing
                    ' The status description is the message unless the body has error_type and a
                    ' messages list, whose first default_message replaces it. The thrown text then
                    ' reads like GET /api/vcenter/vm/x: text.
                    Dim message As String = response.StatusDescription
                    If answer IsNot Nothing AndAlso answer.ContainsKey("error_type") Then
                        errorType = CStr(answer("error_type"))
                        Dim messages As Object() = TryCast(If(answer.ContainsKey("messages"), answer("messages"), Nothing), Object())
                        If messages IsNot Nothing AndAlso messages.Length > 0 Then message = CStr(DirectCast(messages(0), Dictionary(Of String, Object))("default_message"))
                    End If
                    Throw New VSphereApiException(CInt(response.StatusCode), errorType, String.Format("{0} {1}: {2}", method, path, message))
                End Using
            End Try
        End Function

        Private Function ReadJson(ByVal response As WebResponse) As Object
            Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                Dim text As String = reader.ReadToEnd()
                ' An empty body, as an action may answer, gives Nothing instead of a parse error.
                Return If(String.IsNullOrWhiteSpace(text), Nothing, m_Json.DeserializeObject(text))
            End Using
        End Function
    End Class

End Namespace
