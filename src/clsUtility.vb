Imports System.Data.SqlClient

Public Class clsUtility
    ''' <summary>Adds an input parameter named @name to the list.</summary>
    Public Shared Sub AddInputParameter(ByVal list As IList(Of SqlParameter), ByVal name As String, ByVal value As Object)
        list.Add(New SqlParameter("@" & name, value) With {.Direction = ParameterDirection.Input})
    End Sub
End Class
