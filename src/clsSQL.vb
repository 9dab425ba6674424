''' <summary>The queries the program runs on its own database.</summary>
Public Class clsSQL
    ''' <summary>This location's Server row with its LocationMaster row and the administrator (user 1).</summary>
    Public Const Server As String = "SELECT S.*, L.*, U.UserID, U.Password FROM Server AS S INNER JOIN LocationMaster AS L ON S.LocationID = L.LocationID INNER JOIN UserMaster AS U ON U.UserID = 1"

    ''' <summary>Outbox rows not yet uploaded with IDs from @StartPoint to @EndPoint, for the links that go through files (FTP, e-mail, offline).</summary>
    Public Const OutBoxData As String = "SELECT O.*, L.LocationName FROM OutBoxData AS O INNER JOIN LocationMaster AS L ON O.LocationID = L.LocationID WHERE O.isUploaded = 0 AND O.ID BETWEEN @StartPoint AND @EndPoint AND @MathodOfLink IN (53, 54, 55) ORDER BY O.LocationID, O.ID"

    Public Const UpdateOutBoxData As String = "UPDATE OutBoxData SET isUploaded = 1 WHERE ID = @rowid"

    Public Const CheckTableInData As String = "SELECT name FROM sysobjects WHERE xtype = 'U' AND name = @TableName"

    Public Const CheckFieldInTable As String = "SELECT C.name FROM sysobjects AS O INNER JOIN syscolumns AS C ON O.id = C.id WHERE O.xtype = 'U' AND O.name = @TableName AND C.name = @FieldName"
End Class
