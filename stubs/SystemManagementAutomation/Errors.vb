' Stand-in for System.Management.Automation: the error types of PowerShell (only the members the SCVMM code uses).
Namespace System.Management.Automation

    ''' <summary>
    ''' The real ErrorCategory has more members between these names, so the numeric values here do
    ''' not match it; compare by name, not by number.
    ''' </summary>
    Public Enum ErrorCategory
        NotSpecified
        InvalidArgument
        InvalidOperation
        ObjectNotFound
        ParserError
        AuthenticationError
    End Enum

    ''' <summary>Describes an error of a command.</summary>
    Public Class ErrorRecord
        Public Sub New(exception As Exception, errorId As String, errorCategory As ErrorCategory, targetObject As Object)
            ' A Nothing exception is accepted here, unlike the real ErrorRecord constructor, which
            ' throws ArgumentNullException. ToString then throws NullReferenceException.
            Me.Exception = exception
            Me.FullyQualifiedErrorId = errorId
            Me.Category = errorCategory
            Me.TargetObject = targetObject
        End Sub

        Public ReadOnly Property Exception As Exception
        Public ReadOnly Property FullyQualifiedErrorId As String
        Public ReadOnly Property Category As ErrorCategory
        Public ReadOnly Property TargetObject As Object

        Public Overrides Function ToString() As String
            Return Exception.Message
        End Function
    End Class

    ''' <summary>A terminating error of a pipeline.</summary>
    Public Class RuntimeException
        Inherits Exception
        Private m_ErrorRecord As ErrorRecord

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

        Public Overridable ReadOnly Property ErrorRecord As ErrorRecord
            Get
                If m_ErrorRecord Is Nothing Then m_ErrorRecord = New ErrorRecord(Me, Me.GetType().Name, ErrorCategory.NotSpecified, Nothing)
                Return m_ErrorRecord
            End Get
        End Property

        Protected Sub SetErrorRecord(record As ErrorRecord)
            m_ErrorRecord = record
        End Sub
    End Class

    ''' <summary>An error that a command raised on the remote computer.</summary>
    Public Class RemoteException
        Inherits RuntimeException

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, errorId As String, category As ErrorCategory, targetObject As Object)
            MyBase.New(message)
            SetErrorRecord(New ErrorRecord(Me, errorId, category, targetObject))
        End Sub
    End Class

    ''' <summary>User name and password for a remote connection.</summary>
    Public NotInheritable Class PSCredential
        Public Sub New(userName As String, password As Security.SecureString)
            If String.IsNullOrEmpty(userName) Then Throw New ArgumentNullException(NameOf(userName))
            If password Is Nothing Then Throw New ArgumentNullException(NameOf(password))
            Me.UserName = userName
            Me.Password = password
        End Sub

        Public ReadOnly Property UserName As String
        Public ReadOnly Property Password As Security.SecureString

        Friend Function GetClearPassword() As String
            Dim ptr = Runtime.InteropServices.Marshal.SecureStringToGlobalAllocUnicode(Password)
            Try
                Return Runtime.InteropServices.Marshal.PtrToStringUni(ptr)
            Finally
                Runtime.InteropServices.Marshal.ZeroFreeGlobalAllocUnicode(ptr)
            End Try
        End Function
    End Class

End Namespace

Namespace System.Management.Automation.Language

    Public NotInheritable Class CodeGeneration
        ''' <summary>Doubles the single quotes (also the typographic ones) so the text can stand in '...'.</summary>
        Public Shared Function EscapeSingleQuotedStringContent(value As String) As String
            If String.IsNullOrEmpty(value) Then Return String.Empty
            Dim sb As New Text.StringBuilder(value.Length)
            For Each c In value
                sb.Append(c)
                If IsSingleQuote(c) Then sb.Append(c)
            Next
            Return sb.ToString()
        End Function

        Friend Shared Function IsSingleQuote(c As Char) As Boolean
            Return c = "'"c OrElse c = ChrW(&H2018) OrElse c = ChrW(&H2019) OrElse c = ChrW(&H201A) OrElse c = ChrW(&H201B)
        End Function
    End Class

End Namespace
