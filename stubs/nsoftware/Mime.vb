' Stand-in for the IPWorks MIME component (nsoftware.IPWorks): the members BraviRia calls,
' handing on to MimeKit.
Imports MimeKit

Namespace nsoftware.IPWorks
    Public Class MIMEPart
        Public Property ContentType As String = ""
        Public Property ContentTypeAttr As String = ""
        Public Property Headers As String = ""
        Public Property DecodedString As String = ""
        Public Property Filename As String = ""
        Public Property Name As String = ""
        ''' <summary>The file holding the decoded body of a part that has a name or file name.</summary>
        Public Property DecodedFile As String = ""
    End Class

    Public Class Mime
        Inherits System.ComponentModel.Component

        Private Shared ReadOnly latin1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        Public Property MessageHeadersString As String = ""
        Public Property Message As String = ""
        Public ReadOnly Property Parts As New List(Of MIMEPart)

        ''' <summary>Parses MessageHeadersString and Message into Parts: the parts of a multipart entity, else the entity itself.</summary>
        Public Sub DecodeFromString()
            Dim entity As MimeEntity
            Using input As New MemoryStream(latin1.GetBytes(MessageHeadersString.TrimEnd() & vbCrLf & vbCrLf & Message))
                entity = MimeEntity.Load(input)
            End Using
            Parts.Clear()
            Dim children As IEnumerable(Of MimeEntity) = If(TypeOf entity Is Multipart, DirectCast(entity, Multipart), {entity})
            For Each child In children
                Parts.Add(ToPart(child))
            Next
        End Sub

        Private Shared Function ToPart(ByVal entity As MimeEntity) As MIMEPart
            Dim part As New MIMEPart With {
                .ContentType = entity.ContentType.MimeType,
                .ContentTypeAttr = String.Join("; ", entity.ContentType.Parameters.Select(Function(p) p.Name & "=""" & p.Value & """")),
                .Headers = String.Concat(entity.Headers.Select(Function(h) h.Field & ": " & h.Value & vbCrLf)),
                .Name = If(entity.ContentType.Name, ""),
                .Filename = If(entity.ContentDisposition?.FileName, "")}
            Using body As New MemoryStream()
                Dim leaf = TryCast(entity, MimeKit.MimePart)
                If leaf IsNot Nothing AndAlso leaf.Content IsNot Nothing Then
                    leaf.Content.DecodeTo(body)
                Else
                    entity.WriteTo(body, True)
                End If
                part.DecodedString = latin1.GetString(body.ToArray())
                If leaf IsNot Nothing AndAlso (part.Name <> "" OrElse part.Filename <> "") Then
                    part.DecodedFile = Path.GetTempFileName()
                    File.WriteAllBytes(part.DecodedFile, body.ToArray())
                End If
            End Using
            Return part
        End Function
    End Class
End Namespace
