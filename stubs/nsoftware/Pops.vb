' Stand-in for the IPWorks SSL POP3 component (nsoftware.IPWorksSSL): the members BraviRia calls.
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
        Public Property MaxLines As Integer
        Public Property MessageNumber As Integer = 1
        Public ReadOnly Property MessageHeaders As New List(Of HeaderField)
        Public Property MessageText As String = ""

        Public ReadOnly Property Connected As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property MessageCount As Integer
            Get
                Throw New NotImplementedException("POP3 is filled by the e-mail issue")
            End Get
        End Property

        Public Sub Connect()
            Throw New NotImplementedException("POP3 is filled by the e-mail issue")
        End Sub

        Public Sub Disconnect()
        End Sub

        Public Sub Retrieve()
            Throw New NotImplementedException("POP3 is filled by the e-mail issue")
        End Sub

        Public Sub Delete()
            Throw New NotImplementedException("POP3 is filled by the e-mail issue")
        End Sub
    End Class

    ''' <summary>Declared on the form and never used.</summary>
    Public Class Ftps
        Inherits System.ComponentModel.Component
    End Class
End Namespace
