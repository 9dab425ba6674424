' Stand-in for the IPWorks SSL POP3 component (nsoftware.IPWorksSSL): the members BraviRia calls,
' handing on to MailKit's POP3 client.
Imports System.Text.RegularExpressions
Imports MailKit.Net.Pop3
Imports MailKit.Security
Imports MimeKit

Namespace nsoftware.IPWorksSSL
    Public Enum PopsSSLStartModes
        sslAutomatic = 0
        sslImplicit = 1
        sslExplicit = 2
        sslNone = 3
    End Enum

    Public Enum PopsAuthMechanisms
        amUserPassword = 0
    End Enum

    Public Class HeaderField
        Public Property Field As String = ""
        Public Property Value As String = ""
    End Class

    Public Class Pops
        Inherits System.ComponentModel.Component

        Private ReadOnly client As New Pop3Client()

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        Public Property About As String = ""
        Public Property MailServer As String = ""
        Public Property MailPort As Integer = 110
        Public Property User As String = ""
        Public Property Password As String = ""
        Public Property SSLStartMode As PopsSSLStartModes = PopsSSLStartModes.sslAutomatic
        Public Property AuthMechanism As PopsAuthMechanisms = PopsAuthMechanisms.amUserPassword
        ''' <summary>Lines of the body that Retrieve keeps; 0 keeps all.</summary>
        Public Property MaxLines As Integer
        ''' <summary>The message Retrieve and Delete act on, counted from 1.</summary>
        Public Property MessageNumber As Integer = 1
        Public ReadOnly Property MessageHeaders As New List(Of HeaderField)
        Public Property MessageText As String = ""

        Public ReadOnly Property Connected As Boolean
            Get
                Return client.IsConnected
            End Get
        End Property

        Public ReadOnly Property MessageCount As Integer
            Get
                Return client.Count
            End Get
        End Property

        ''' <summary>Connects and logs in; a refused login leaves it disconnected.</summary>
        Public Sub Connect()
            Dim options As SecureSocketOptions = SecureSocketOptions.Auto
            If SSLStartMode = PopsSSLStartModes.sslNone Then options = SecureSocketOptions.None
            If SSLStartMode = PopsSSLStartModes.sslImplicit Then options = SecureSocketOptions.SslOnConnect
            If SSLStartMode = PopsSSLStartModes.sslExplicit Then options = SecureSocketOptions.StartTls
            client.Connect(MailServer, MailPort, options)
            Try
                client.Authenticate(User, Password)
            Catch
                client.Disconnect(True)
                Throw
            End Try
        End Sub

        ''' <summary>Logs out, which makes the server remove the messages marked for deletion.</summary>
        Public Sub Disconnect()
            If client.IsConnected Then client.Disconnect(True)
        End Sub

        ''' <summary>Fetches message MessageNumber into MessageHeaders and MessageText (MaxLines lines of it when above 0).</summary>
        Public Sub Retrieve()
            Dim latin1 = System.Text.Encoding.GetEncoding(28591)
            Dim raw As String
            Using stream = client.GetStream(MessageNumber - 1), reader As New StreamReader(stream, latin1)
                raw = reader.ReadToEnd()
            End Using
            Dim gap = Regex.Match(raw, "\r?\n\r?\n")
            Dim headEnd = If(gap.Success, gap.Index + gap.Length, raw.Length)
            MessageHeaders.Clear()
            Using head As New MemoryStream(latin1.GetBytes(raw.Substring(0, headEnd)))
                For Each h In HeaderList.Load(head)
                    MessageHeaders.Add(New HeaderField With {.Field = h.Field, .Value = h.Value})
                Next
            End Using
            MessageText = raw.Substring(headEnd)
            If MaxLines > 0 Then
                MessageText = String.Join(vbCrLf, Regex.Split(MessageText, "\r?\n").Take(MaxLines))
            End If
        End Sub

        ''' <summary>Marks message MessageNumber for deletion.</summary>
        Public Sub Delete()
            client.DeleteMessage(MessageNumber - 1)
        End Sub
    End Class

    ''' <summary>Declared on the form and never used.</summary>
    Public Class Ftps
        Inherits System.ComponentModel.Component
    End Class
End Namespace
