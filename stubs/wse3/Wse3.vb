' Stand-in for the Web Services Enhancements 3.0 client library (Microsoft.Web.Services3):
' only the members that BridaTia calls. The user name token travels with every request as
' HTTP basic credentials, so the project service stand-in knows who calls.
Imports System.Net
Imports System.Web.Services.Protocols

Namespace Microsoft.Web.Services3

    Public Class WebServicesClientProtocol
        Inherits SoapHttpClientProtocol

        Private pToken As Security.Tokens.UsernameToken

        Public Sub SetClientCredential(Of T As Security.Tokens.UsernameToken)(ByVal token As T)
            pToken = token
        End Sub

        ''' <summary>
        ''' The policy is ignored in this stub, whereas WSE 3.0 applies its assertions to the
        ''' messages the proxy sends.
        ''' </summary>
        Public Sub SetPolicy(ByVal policy As Design.Policy)
        End Sub

        Protected Overrides Function GetWebRequest(ByVal uri As Uri) As WebRequest
            Dim request As WebRequest = MyBase.GetWebRequest(uri)
            If pToken IsNot Nothing Then
                Dim pair As String = pToken.Username & ":" & pToken.Password
                request.Headers("Authorization") = "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(pair))
            End If
            Return request
        End Function

    End Class

End Namespace

Namespace Microsoft.Web.Services3.Security.Tokens

    Public Enum PasswordOption
        SendHashed
    End Enum

    Public Class UsernameToken
        Public ReadOnly Property Username As String
        Public ReadOnly Property Password As String

        ''' <summary>
        ''' The passwordOption argument is ignored here; WSE 3.0 would hash the password into the
        ''' SOAP security header.
        ''' </summary>
        Public Sub New(ByVal username As String, ByVal password As String, ByVal passwordOption As PasswordOption)
            Me.Username = username
            Me.Password = password
        End Sub
    End Class

End Namespace

Namespace Microsoft.Web.Services3.Design

    Public Class PolicyAssertion
    End Class

    Public Class UsernameOverTransportAssertion
        Inherits PolicyAssertion
    End Class

    Public Class Policy
        Public ReadOnly Property Assertions As New List(Of PolicyAssertion)

        Public Sub New()
        End Sub

        Public Sub New(ByVal assertion As PolicyAssertion)
            Assertions.Add(assertion)
        End Sub
    End Class

End Namespace
