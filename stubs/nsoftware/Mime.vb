' Stand-in for the IPWorks MIME component (nsoftware.IPWorks): the members BraviRia calls.
Namespace nsoftware.IPWorks
    Public Class MIMEPart
        Public Property ContentType As String = ""
        Public Property ContentTypeAttr As String = ""
        Public Property Headers As String = ""
        Public Property DecodedString As String = ""
        Public Property Filename As String = ""
        Public Property Name As String = ""
        Public Property DecodedFile As String = ""
    End Class

    Public Class Mime
        Inherits System.ComponentModel.Component

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        Public Property MessageHeadersString As String = ""
        Public Property Message As String = ""
        Public ReadOnly Property Parts As New List(Of MIMEPart)

        Public Sub DecodeFromString()
            Throw New NotImplementedException("MIME is filled by the e-mail issue")
        End Sub
    End Class
End Namespace
