''' <summary>One column of a row that clsXmlUtility writes into an Insert or Update element.</summary>
Public Class ColumnNameValue
    ''' <summary>
    ''' Only the name and value are set here; the other properties keep their defaults, so
    ''' ColumnUserData, VoucherDate, VoucherYMD, Prefix and Suffix start as "", the numbers as 0 and
    ''' the flags as False.
    ''' </summary>
    Public Sub New(ByVal columnName As String, ByVal columnValue As Object)
        Me.ColumnName = columnName
        Me.ColumnValue = columnValue
    End Sub

    Public Property ColumnName As String
    Public Property ColumnValue As Object
    Public Property ColumnUserData As String = ""
    Public Property FKey As Boolean
    Public Property Base As Integer
    Public Property NoOfChar As Integer
    Public Property GenerateVchNumber As Boolean
    Public Property VoucherID As Integer
    Public Property VoucherDate As String = ""
    Public Property VoucherYMD As String = ""
    Public Property Prefix As String = ""
    Public Property Suffix As String = ""
End Class
