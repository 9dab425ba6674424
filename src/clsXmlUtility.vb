Imports System.Xml
Imports System.Data.SqlClient

Imports Microsoft.SqlServer.Server
Imports System.Xml.Linq
Imports System.Text

''' <summary>
''' Collects database changes as an XML batch under a "Sql" root (Insert, Update, Delete and raw sql
''' elements built by the AddXmlFor* methods), replays such a batch inside one SQL Server
''' transaction in SaveXmlData, queues the resulting XML as outbox rows per destination location,
''' and generates serial, character and child IDs. Every member is Shared, so there is no instance
''' state; generated keys travel between batch elements only through the Hashtable that SaveXmlData
''' passes to AddParValue.
''' </summary>
Public Class clsXmlUtility


#Region " Public Enumerations "

    ''' <summary>
    ''' Radix for ReturnNewNumber: the value is how many symbols of its 0-9A-Z digit table are in
    ''' use, so Ten uses 0-9, TwentySix uses 0-9 and A-P, and ThirtySix uses 0-9 and A-Z.
    ''' </summary>
    Enum Base
        Ten = 10
        TwentySix = 26
        ThirtySix = 36
    End Enum

    ''' <summary>
    ''' Width of a generated character ID. GenerateCharID and GenerateChildID use it only to seed an
    ''' all-zero string of this length when no earlier ID exists; after that the width follows the
    ''' stored value, and ReturnNewNumber keeps that width from then on.
    ''' </summary>
    Enum NoOfChar
        OneDigit = 1
        TwoDigit = 2
        ThreeDigit = 3
        FourDigit = 4
        FiveDigit = 5
        SixDigit = 6
        SevenDigit = 7
        EightDigit = 8
        NineDigit = 9
        TenDigit = 10
    End Enum

#End Region


    ''' <summary>
    ''' Builds the WHERE tail of a DELETE from the element's Value, which concatenates all
    ''' descendant text; it yields just the condition because AddXmlForDelete gives the Delete
    ''' element a single Where child and no columns.
    ''' </summary>
    Private Shared Function GetDeleteCommand(ByVal xElement As XElement) As String
        GetDeleteCommand = " WHERE " + xElement.Value
    End Function

    Private Shared Function GetUpdateCommand(ByVal xElement As XElement, ByVal sIDColumnName As String) As String
        Dim strSQL As String = " set "
        For Each xele As XElement In xElement.Elements
            If xele.Name.LocalName.ToLower() = "where" Then
                ' Drops the comma left after the last pair before the where clause is appended.
                strSQL = strSQL.Remove(strSQL.Length - 1)
                strSQL = strSQL + " where " + xele.Value
            Else
                If xele.Name.LocalName.ToLower() <> sIDColumnName.ToLower() Then
                    strSQL = strSQL + xele.Name.LocalName + "=@" + xele.Name.LocalName + ","
                End If
            End If
        Next
        Return strSQL
    End Function

    ''' <summary>
    ''' Returns " where " plus the text of the first Where child, or an empty string when there is
    ''' none; SaveXmlData uses the empty result to skip the pre-insert delete.
    ''' </summary>
    Private Shared Function GetWhereCondFromXmlNode(ByVal xElement As XElement) As String
        Dim strWhereCond As String = ""
        For Each xele As XElement In xElement.Elements
            If xele.Name.LocalName.ToLower() = "where" Then
                strWhereCond = strWhereCond & " where " & xele.Value
                Exit For
            End If
        Next
        Return strWhereCond
    End Function
    ''' <summary>
    ''' Lists the child element names, comma separated, for an INSERT column list. It skips Where
    ''' with the same test and order as GetParmFromXml, so column i always lines up with parameter
    ''' i. With no column children the builder is empty and Remove(-1) throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Private Shared Function GetColumnNameFromXmlNode(ByVal xElement As XElement) As String

        Dim strSQLBuilder As New StringBuilder

        For Each xele As XElement In xElement.Elements
            If xele.Name.LocalName.ToLower() <> "where" Then
                strSQLBuilder.Append(xele.Name.LocalName + ",")
            End If
        Next
        ' Remove last character from SqlBuilder.
        Return strSQLBuilder.ToString().Remove(strSQLBuilder.Length - 1)
    End Function
    Private Shared Function GetParmFromXml(ByVal xElement As XElement) As String
        Dim strSQLBuilder As New StringBuilder
        For Each xele As XElement In xElement.Elements
            If xele.Name.LocalName.ToLower() <> "where" Then
                strSQLBuilder.Append("@" + xele.Name.LocalName + ",")
            End If
        Next
        ' Remove last character from SqlBuilder.
        Return strSQLBuilder.ToString().Remove(strSQLBuilder.Length - 1)
    End Function
    ''' <summary>
    ''' Fills the parameters of an INSERT from the element's children and, for marked children,
    ''' resolves or generates the value first. Each resolved value is written back into the element
    ''' and its attributes are removed, so the XML that SaveXmlData later forwards to the outbox
    ''' carries final values instead of markers. The checks run in a fixed order: FKey, then
    ''' GenerateVchNumber, then GenerateID, then NoOfChar alone, then plain values; the Where child
    ''' never becomes a parameter.
    ''' </summary>
    Private Shared Sub AddParValue(ByRef xElement As XElement, ByVal sqlCommand As SqlCommand, ByVal sqlConnection As SqlConnection, ByVal strTableName As String, ByVal mytransaction As SqlTransaction, ByVal hashTable As Hashtable)
        sqlCommand.Parameters.Clear()
        Dim i As Integer
        For Each xele As XElement In xElement.Elements
            ' FKey marks a value that is the KeyName of an earlier Insert in the same batch; its
            ' text is looked up in hashTable, so that earlier element must already have run and
            ' stored its generated ID there.
            If xele.Attributes("FKey").Any() Then
                ' Prefix and Suffix are read together because InsertDataIntoXMLNode always writes
                ' both when either is set. Example: Prefix "INV-", looked-up ID 42 and Suffix "/A"
                ' give the value "INV-42/A".
                If xele.Attributes("Prefix").Any() Then
                    sqlCommand.Parameters.AddWithValue("@" + xele.Name.LocalName, xele.Attribute("Prefix").Value + hashTable(xele.Value).ToString() + xele.Attribute("Suffix").Value)
                    xele.SetValue(xele.Attribute("Prefix").Value + hashTable(xele.Value).ToString() + xele.Attribute("Suffix").Value)
                    xele.RemoveAttributes()
                Else
                    sqlCommand.Parameters.AddWithValue("@" + xele.Name.LocalName, hashTable(xele.Value))
                    xele.SetValue(hashTable(xele.Value).ToString())
                    xele.RemoveAttributes()
                End If
            ElseIf xele.Attributes("GenerateVchNumber").Any() Then
                i = 0
                ' The voucher number comes from GenerateMemoID, which needs the VourcherDate and
                ' VchYMD attributes that InsertDataIntoXMLNode writes alongside GenerateVchNumber.
                i = GenerateMemoID(sqlConnection, strTableName, CInt(xele.Attribute("GenerateVchNumber").Value), CDate(xele.Attribute("VourcherDate").Value), xele.Attribute("VchYMD").Value, mytransaction)
                sqlCommand.Parameters.AddWithValue("@" + xele.Name.LocalName, i)
                xele.SetValue(i)
                xele.RemoveAttributes()
            ElseIf xele.Attributes("GenerateID").Any() Then
                Dim strID As String = ""
                ' The ID column is this child's own element name, and GenerateCharID reads the
                ' current maximum of that column in strTableName; NoOfChar and Base must both be
                ' present.
                strID = GenerateCharID(sqlConnection, strTableName, xele.Name.LocalName, CInt(xele.Attribute("NoOfChar").Value), CInt(xele.Attribute("Base").Value), mytransaction)
                sqlCommand.Parameters.AddWithValue("@" + xele.Name.LocalName, strID)
                xele.SetValue(strID)
                xele.RemoveAttributes()
            ElseIf xele.Attributes("NoOfChar").Any() Then
                Dim newProductChildId As String = ""
                newProductChildId = GenerateCharID(sqlConnection, strTableName, xele.Name.LocalName, CInt(xele.Attribute("NoOfChar").Value), CInt(xele.Attribute("Base").Value), mytransaction)
                sqlCommand.Parameters.AddWithValue("@" + xele.Name.LocalName, newProductChildId)
                xele.SetValue(newProductChildId)
                xele.RemoveAttributes()
            ElseIf xele.Name.LocalName.ToLower() <> "where" Then
                sqlCommand.Parameters.AddWithValue("@" + xele.Name.LocalName, xele.Value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Parameter builder for updates and deletes. It resolves FKey children as the insert overload
    ''' does but generates no IDs, and it skips the child named sIDColumnName, compared
    ''' case-sensitively, so an UPDATE whose SET list omits the ID column gets no parameter for it.
    ''' With the default argument every child except Where is added.
    ''' </summary>
    Private Shared Sub AddParValue(ByRef xElement As XElement, ByVal sqlCommand As SqlCommand, ByVal hashTable As Hashtable, Optional ByVal sIDColumnName As String = "")
        sqlCommand.Parameters.Clear()

        For Each xele As XElement In xElement.Elements
            If xele.Name.LocalName <> sIDColumnName Then
                If xele.Attributes("FKey").Any() Then
                    If xele.Attributes("Prefix").Any() Then
                        sqlCommand.Parameters.AddWithValue("@" + xele.Name.LocalName, xele.Attribute("Prefix").Value + hashTable(xele.Value).ToString() + xele.Attribute("Suffix").Value)
                        xele.SetValue(xele.Attribute("Prefix").Value + hashTable(xele.Value).ToString() + xele.Attribute("Suffix").Value)
                        xele.RemoveAttributes()
                    Else
                        sqlCommand.Parameters.AddWithValue("@" + xele.Name.LocalName, hashTable(xele.Value))
                        xele.SetValue(hashTable(xele.Value).ToString())
                        xele.RemoveAttributes()
                    End If
                ElseIf xele.Name.LocalName.ToLower() <> "where" Then
                    sqlCommand.Parameters.AddWithValue("@" + xele.Name.LocalName, xele.Value)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds each non-Where child's text as a parameter with no key lookup or ID generation, and
    ''' leaves the element unchanged.
    ''' </summary>
    Private Shared Sub AddParValue(ByVal xElement As XElement, ByVal sqlCommand As SqlCommand)
        sqlCommand.Parameters.Clear()
        For Each xele As XElement In xElement.Elements
            If xele.Name.LocalName.ToLower() <> "where" Then
                sqlCommand.Parameters.AddWithValue("@" + xele.Name.LocalName, xele.Value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rewrites an Update element so it holds every current column of the affected row instead of
    ''' only the changed ones. It keeps the Table attribute and the Where text, removes all
    ''' children, reads the table's computed column names, then reads the rows matching the Where
    ''' text and adds each column not in that list as a lowercased child with its stored value.
    ''' SaveXmlData calls it after the UPDATE has run, so the values are the ones just written.
    ''' </summary>
    Private Shared Sub AddAllFieldToXML(ByRef xElement As XElement, ByVal sqlConnection As SqlConnection, ByVal myTransaction As SqlTransaction)
        ' Add the all field to the update command if not specify in xml data 


        Dim pos As Integer
        Dim insPos As Integer = 0
        Dim FldNodeIns As XElement
        Dim SqlCommand As SqlCommand = Nothing
        ' Starts with two empty slots; each name is written into the second-to-last slot after the
        ' array grows by one, so after n names index 0 and the last index stay Nothing. Example:
        ' one computed column Total gives {Nothing, "Total", Nothing}.
        Dim arrColumnList(1) As String
        Dim iRow As Integer = 0
        Dim dr As SqlDataReader

        Dim sSrcTable As String = ""
        Dim sWhereCond As String = ""
        sSrcTable = xElement.Attribute("Table").Value
        For Each xele As XElement In xElement.Elements
            If xele.Name.LocalName.ToLower() = "where" Then
                sWhereCond = xele.Value
            End If
        Next
        ' Removes the Where child together with the columns; its text was saved just above and is
        ' added back at the end.
        xElement.RemoveNodes()

        Dim strOuterQuery As New StringBuilder
        ' syscolumns.IsComputed = 1 selects the table's computed columns, whose values cannot be
        ' written, so they must not appear as children.
        strOuterQuery.Append("SELECT SC.name FROM sysobjects SO INNER JOIN syscolumns SC ON SO.id = SC.id WHERE SO.Name = @TableName AND SC.IsComputed = 1")

        SqlCommand = New SqlCommand(strOuterQuery.ToString, sqlConnection)
        SqlCommand.Parameters.AddWithValue("@TableName", If(sSrcTable, ""))
        SqlCommand.Transaction = myTransaction
        ' This reader must be closed before another command runs on the same connection, which is
        ' why dr.Close comes before the second query.
        dr = SqlCommand.ExecuteReader
        While (dr.Read())
            For i As Integer = 0 To dr.FieldCount - 1
                ' Add the column name to array
                ReDim Preserve arrColumnList(UBound(arrColumnList) + 1)
                arrColumnList(UBound(arrColumnList) - 1) = dr.GetValue(i)
            Next
        End While
        ' Array.Sort places the Nothing entries first, so real names start at index 2 and
        ' BinarySearch finds them at an index of 2 or more. Example: {Nothing, "Total", Nothing}
        ' sorts to {Nothing, Nothing, "Total"}.
        Array.Sort(arrColumnList)

        dr.Close()

        strOuterQuery = New StringBuilder
        ' Reads the target row by the saved Where text; if several rows match, the columns of each
        ' are added, and if none match the element ends with only its Where child.
        strOuterQuery.Append("SELECT * FROM " + sSrcTable + " WHERE " + sWhereCond)

        SqlCommand = New SqlCommand(strOuterQuery.ToString, sqlConnection)
        SqlCommand.Transaction = myTransaction
        dr = SqlCommand.ExecuteReader
        While (dr.Read())
            ' With GenID8Remote set, the column named by the IDColumnName attribute is never added
            ' back, so the element must then also carry IDColumnName.
            For i As Integer = 0 To dr.FieldCount - 1
                '  xml must contain the genid else add to xml data for all insert or update if genid is there
                If xElement.Attributes("GenID8Remote").Any() AndAlso xElement.Attribute("IDColumnName").Value = dr.GetName(i) Then
                    ' do nothing 
                Else
                    pos = Array.BinarySearch(arrColumnList, dr.GetName(i))
                    ' A computed name is found at index 2 or more and skipped; any other name gets
                    ' a negative result and is added. Example: with {Nothing, Nothing, "Total"},
                    ' "Total" returns 2 and is skipped, while "Qty" returns a negative number and
                    ' becomes a qty child.
                    If pos <= 0 Then
                        FldNodeIns = New XElement(dr.GetName(i).ToLower(), dr.GetValue(i))
                        ' AddFirst puts each new child before the previous ones, so columns end up
                        ' in reverse reader order and always ahead of the Where element appended
                        ' below.
                        xElement.AddFirst(FldNodeIns)
                    End If
                End If
            Next
        End While

        dr.Close()

        ' The Where child is restored as CDATA, matching AddXmlForUpdate, so a later
        ' GetUpdateCommand or CheckForUpdate on this element still finds it.
        If sWhereCond.Length > 0 Then
            xElement.Add(New XElement("Where", New XCData(sWhereCond)))
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the table named by the Table attribute already has a row matching the
    ''' first Where child; SaveXmlData uses it to choose between UPDATE and INSERT. The element must
    ''' have a Where child, which AddXmlForUpdate always adds.
    ''' </summary>
    Private Shared Function CheckForUpdate(ByVal xElement As XElement, ByVal sqlConnection As SqlConnection, ByVal myTransaction As SqlTransaction) As Boolean
        Dim result As Boolean
        Dim sqlCommand As SqlCommand = Nothing
        Dim sqlDatareader As SqlDataReader = Nothing
        Dim sqlBuilder As New StringBuilder
        result = False
        For Each xele As XElement In xElement.Elements
            If xele.Name.LocalName.ToLower() = "where" Then
                sqlBuilder.Append("SELECT * FROM " & xElement.Attribute("Table").Value & " WHERE " & xele.Value)
                Exit For
            End If
        Next
        ' An empty builder means no Where child was found, so no query is run.
        If sqlBuilder.Length > 1 Then
            ' Check for Record exist
            sqlCommand = New SqlCommand(sqlBuilder.ToString, sqlConnection)
            sqlCommand.Transaction = myTransaction
            sqlDatareader = sqlCommand.ExecuteReader
            If sqlDatareader.HasRows() Then
                result = True
            End If
        End If
        sqlDatareader.Close()
        Return result
    End Function


    ''' <summary>
    ''' Returns the SUM of Quantity for one SerialNumber in strTable, using its own connection
    ''' outside any batch transaction. When no row matches, SUM yields NULL, IsDBNull is True and
    ''' the Decimal default 0 is returned.
    ''' </summary>
    Public Shared Function ReturnTotal(ByVal dblSerialNumber As Decimal, ByVal strTable As String) As Decimal

        Dim cmd As SqlCommand
        Dim strSQL As New StringBuilder
        Dim conn As New SqlConnection(GLOBAL_HashTable(HTKey.ConnectionString).ToString())
        Dim result As Decimal
        ' The connection is opened before the Try, so only failures after a successful open reach
        ' the Finally that closes it.
        conn.Open()
        strSQL.Append("SELECT SUM(Quantity) AS Qty FROM " & strTable & " WHERE SerialNumber = @SerialNumber;")
        cmd = New SqlCommand(strSQL.ToString(), conn)
        cmd.Parameters.AddWithValue("@SerialNumber", dblSerialNumber)

        Try
            Dim total As Object = cmd.ExecuteScalar()
            If Not IsDBNull(total) Then result = total
        Finally
            conn.Close()
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Stores an incoming message in InBoxData and answers the sending location. The XML is
    ''' inserted under iOutboxID only if that ID is not yet stored, so a repeated delivery is not
    ''' inserted again. A message that is itself a response for OutBoxData stops there. Otherwise an
    ''' Update batch setting IsResponse and IsUploaded to 1 on the sender's OutBoxData row is built
    ''' and queued as a new OutBoxData row addressed to iFromLocationID. All statements share one
    ''' named transaction, committed once.
    ''' </summary>
    Public Shared Sub SaveDataToInbox(ByVal iCurrentLocationID As Integer, ByVal strXML As String, ByVal iOutboxID As Double, ByVal iFromLocationID As Integer)

        Dim xRoot As XElement = Nothing
        Dim strSQLStr As String = ""
        Dim iCount As Integer = 0
        Dim SQLConnection As SqlConnection = Nothing
        Dim sqlTrans As SqlTransaction = Nothing
        Dim blnSuccess As Boolean = False
        Dim cmd As SqlCommand = Nothing
        Dim headerString As New StringBuilder


        SQLConnection = New SqlConnection(GLOBAL_HashTable(HTKey.ConnectionString).ToString)
        SQLConnection.Open()
        ' The transaction name is used again by Rollback in the catch block.
        sqlTrans = SQLConnection.BeginTransaction("MyTransaction")
        Try

            'code for checking that if outboxdata id is exist or not
            headerString = New StringBuilder()
            headerString.Append("Select ID from InBoxData where ID=@ID")
            cmd = New SqlCommand(headerString.ToString, SQLConnection)
            cmd.Parameters.AddWithValue("@ID", iOutboxID)
            cmd.CommandTimeout = 0
            cmd.Transaction = sqlTrans
            ' ExecuteScalar returns Nothing when no row matches; assigned to a String it stays
            ' Nothing, and VB string comparison treats Nothing as equal to "", so the insert below
            ' runs exactly when the ID is absent.
            strSQLStr = cmd.ExecuteScalar()
            If strSQLStr = "" Then
                headerString = New StringBuilder()
                headerString.Append("insert into InboxData(ID,InboxXML) values(@ID, @InboxXml)")
                cmd = New SqlCommand(headerString.ToString, SQLConnection)
                cmd.Transaction = sqlTrans
                cmd.CommandTimeout = 0
                cmd.Parameters.AddWithValue("@ID", iOutboxID)
                cmd.Parameters.AddWithValue("@InboxXml", strXML)
                cmd.ExecuteNonQuery()
            End If

            ' Both markers must appear in the raw XML text. Such a response is only stored and no
            ' reply is queued for it; the Finally block then closes the already closed connection
            ' again, which SqlConnection allows.
            If InStr(strXML, "<IsResponse>1</IsResponse>") > 0 And InStr(strXML, "OutBoxData") > 0 Then
                sqlTrans.Commit()
                SQLConnection.Close()
                Return
            End If

            Dim strWhereCond As String = ""
            ' The Double is turned into text by concatenation; for example iOutboxID 234.0323
            ' gives " ID = 234.0323".
            strWhereCond = " ID = " & iOutboxID
            ' listColumnNameValue is the shared list that AddXmlForUpdate turns into column
            ' elements; InsertDataIntoXMLNode empties it, and the Clear below leaves it empty for
            ' the next user as well.
            listColumnNameValue.Add(New ColumnNameValue("IsResponse", 1))
            listColumnNameValue.Add(New ColumnNameValue("IsUploaded", 1))

            ' xRoot is Nothing here, so AddXmlForUpdate creates the Sql root and hands it back
            ' through its ByRef parameter.
            AddXmlForUpdate(xRoot, "OutBoxData", listColumnNameValue, strWhereCond, "")
            listColumnNameValue.Clear()

            Dim iSerialNo As Double
            ' The reply's ID carries the receiving location in its fractional part. Example:
            ' counter value 57 at location 12 gives 57.0012.
            iSerialNo = GenerateSerialNumber(SQLConnection, "OutboxData", "ID", iCurrentLocationID, sqlTrans)

            headerString = New StringBuilder()
            headerString.Append("insert into OutBoxData(ID, OutBoxXML, LocationID,IsResponse) values(@ID, @OutboxXML,@LocationId, @IsResponse)")
            cmd = New SqlCommand(headerString.ToString, SQLConnection)
            cmd.CommandTimeout = 0
            cmd.Transaction = sqlTrans
            cmd.Parameters.AddWithValue("@ID", iSerialNo)
            cmd.Parameters.AddWithValue("@OutboxXML", xRoot.ToString)
            cmd.Parameters.AddWithValue("@IsResponse", 1)
            cmd.Parameters.AddWithValue("@LocationID", iFromLocationID)

            cmd.ExecuteNonQuery()
            sqlTrans.Commit()
            SQLConnection.Close()
        Catch exSQL As SqlException
            ' Only SqlException triggers the explicit rollback of the named transaction; the
            ' message goes to the SQL CLR pipe and the exception is rethrown so callers still see
            ' it.
            sqlTrans.Rollback("MyTransaction")
            SqlContext.Pipe.Send("Error" & exSQL.Message)
            Throw
        Finally
            If SQLConnection IsNot Nothing Then
                SQLConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Replays an XML batch against the database in one named transaction. Each child of the root
    ''' is one step (Insert, Update, Delete, sp or sql), handled in document order. IDs generated by
    ''' inserts are stored in tHash under the element's KeyName so later FKey children can use them.
    ''' Elements are changed in place while running, and when bFromFrontEnd is True the finished XML
    ''' goes to SendDataToOutBox. With bFromFrontEnd False, inserts first delete matching rows and
    ''' updates become upserts.
    ''' </summary>
    Public Shared Sub SaveXmlData(ByVal sXML As String, ByVal sExportTableName As String, ByVal sExportTableColumnName As String, ByVal sEndPointColumnName As String, ByVal bFromFrontEnd As Boolean, ByVal iMLDataType As Integer, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer, ByVal strReturnKey As String, ByRef Output1 As Object)

        Dim SQLConnection As SqlConnection = Nothing
        Dim sqlTrans As SqlTransaction = Nothing
        Dim flgUpdateUsed As Boolean = False
        Dim tHash As New Hashtable
        ' XElement.Parse runs before the Try, so malformed XML throws before any connection is
        ' opened.
        Dim xRoot As XElement = XElement.Parse(sXML)
        Dim dblSerialNumber As Double = 0
        Dim tableName As String = String.Empty
        Dim previousTable As String = String.Empty
        Dim IDColumnName As String = String.Empty
        Dim insertID As String = String.Empty
        Dim failureReason As String = String.Empty

        Try
            SQLConnection = New SqlConnection(GLOBAL_HashTable(HTKey.ConnectionString).ToString())
            SQLConnection.Open()
            ' Every command below is attached to sqlTrans; the name is reused by the Rollback in
            ' the catch block.
            sqlTrans = SQLConnection.BeginTransaction("MyTransaction")

            Dim sqlCommand As SqlCommand = Nothing
            ' Elements are handled strictly in order; an FKey child can only use a KeyName stored
            ' by an Insert that appears earlier in the batch.
            For Each xte As XElement In xRoot.Elements
                Dim headerString As New StringBuilder()
                ' xte.@Table is Nothing for elements without a Table attribute, such as sql
                ' elements.
                tableName = xte.@Table
                ' Element names are compared after ToLower, so any capitalisation of Insert,
                ' Update, Delete, sp or sql is accepted, and any other name is passed over.
                Select Case xte.Name.LocalName.ToLower()
                    Case "insert"
                        ' Set Table Name.
                        If xte.Attributes("IDColumnName").Any Then
                            IDColumnName = xte.Attribute("IDColumnName").Value
                        Else
                            IDColumnName = ""
                        End If
                        ' GenerateID on the Insert element makes the ID here instead of relying on
                        ' an identity column: a character ID when NoOfChar is present, otherwise a
                        ' serial number. The ID is appended as a child named by IDColumnName, and
                        ' IDColumnName is then cleared so the identity handling further down is
                        ' skipped for this element.
                        If xte.Attributes("GenerateID").Any Then
                            If xte.Attributes("NoOfChar").Any Then
                                Dim strID As String = ""
                                strID = GenerateCharID(SQLConnection, tableName, IDColumnName, CInt(xte.Attribute("NoOfChar").Value), CInt(xte.Attribute("Base").Value), sqlTrans)
                                xte.Add(New XElement(IDColumnName, strID))
                                If xte.Attributes("KeyName").Any Then
                                    ' Hashtable.Add throws ArgumentException on a duplicate key,
                                    ' so each KeyName must be unique within one batch.
                                    tHash.Add(xte.Attribute("KeyName").Value, strID)
                                End If
                                xte.Attribute("IDColumnName").Remove()
                                ' Attributes(...).Remove does nothing when KeyName is absent,
                                ' whereas Attribute(...).Remove on the neighbouring lines requires
                                ' the attribute to exist.
                                xte.Attributes("KeyName").Remove()
                                xte.Attribute("GenerateID").Remove()
                                xte.Attribute("NoOfChar").Remove()
                                xte.Attribute("Base").Remove()
                                IDColumnName = ""
                            Else
                                ' The serial number's fractional part is iCreateLocationID; see
                                ' GenerateSerialNumber.
                                dblSerialNumber = GenerateSerialNumber(SQLConnection, tableName, IDColumnName, iCreateLocationID, sqlTrans)
                                xte.Add(New XElement(IDColumnName, dblSerialNumber))
                                If xte.Attributes("KeyName").Any Then
                                    tHash.Add(xte.Attribute("KeyName").Value, dblSerialNumber)
                                End If
                                ' With GenID8Remote the IDColumnName, KeyName and GenerateID
                                ' attributes stay on the element, so the GenID8Remote checks below
                                ' still apply and the markers remain in the forwarded XML.
                                If Not xte.Attributes("GenID8Remote").Any Then
                                    xte.Attribute("IDColumnName").Remove()
                                    xte.Attributes("KeyName").Remove()
                                    xte.Attribute("GenerateID").Remove()
                                End If
                                IDColumnName = ""
                            End If
                        ElseIf xte.Attributes("GenerateChildID").Any Then
                            Dim strProductChildId As String
                            strProductChildId = xte.Attribute("ProductID").Value
                            strProductChildId = GenerateChildID(SQLConnection, tableName, IDColumnName, xte.Attribute("WhereCond").Value, CInt(xte.Attribute("NoOfChar").Value), CInt(xte.Attribute("Base").Value), xte.Attribute("ProductID").Value, xte.Attribute("LocationCode").Value, sqlTrans)
                            xte.Add(New XElement(IDColumnName, strProductChildId.Substring(0, 4)))
                            Dim strChildId As String = xte.Attribute("ProductID").Value & strProductChildId.Substring(0, 4) & xte.Attribute("LocationCode").Value
                            xte.Add(New XElement("ProductChildID", strChildId))
                            If xte.Attributes("KeyName").Any Then
                                tHash.Add(xte.Attribute("KeyName").Value, strProductChildId.Substring(0, 4))
                            End If
                            xte.Attribute("IDColumnName").Remove()
                            xte.Attributes("KeyName").Remove()
                            xte.Attribute("GenerateChildID").Remove()
                            xte.Attribute("NoOfChar").Remove()
                            xte.Attribute("Base").Remove()
                            xte.Attribute("WhereCond").Remove()
                            xte.Attribute("ProductID").Remove()
                            xte.Attribute("LocationCode").Remove()
                            IDColumnName = ""
                            ' GenerateChildID returns an existing ChildID with "Old" appended when
                            ' WhereCond already matches a row, e.g. "0003Old"; any result longer
                            ' than four characters takes this path. No row is inserted, a Where on
                            ' ProductChildID is added instead, and Continue For also skips the
                            ' previousTable assignment at the end of the loop.
                            If strProductChildId.Length > 4 Then
                                xte.Add(New XElement("Where", New XCData(" ProductChildID = '" & strChildId & "'")))
                                Continue For
                            End If
                        End If

                        ' With bFromFrontEnd False, rows matching the element's Where child are
                        ' deleted before the insert, so inserting the same element again replaces
                        ' the row instead of duplicating it.
                        If bFromFrontEnd = False Then
                            ' Search for where condition 
                            Dim sWhereCond As String = GetWhereCondFromXmlNode(xte)
                            If sWhereCond.Length > 0 Then
                                ' headerString is not reset after this, so the insert command text
                                ' built below begins with this same DELETE and runs it again in
                                ' that batch before the INSERT.
                                headerString.Append("delete from " & tableName & " " & sWhereCond & ";")
                                sqlCommand = New SqlCommand(headerString.ToString(), SQLConnection)
                                sqlCommand.Transaction = sqlTrans

                                ' This overload resolves FKey children and writes the results into
                                ' xte, so the insert parameters built later see plain values.
                                AddParValue(xte, sqlCommand, tHash)
                                sqlCommand.ExecuteNonQuery()
                            End If

                        End If

                        ' IDENTITY_INSERT is switched on only when the element still names an ID
                        ' column, has no GenID8Remote and bFromFrontEnd is False; elements whose
                        ' ID was generated above have IDColumnName cleared and never reach this.
                        If bFromFrontEnd = False And Not xte.Attributes("GenID8Remote").Any And Not IDColumnName = "" Then
                            headerString.Append("SET IDENTITY_INSERT " + tableName + " ON; ")
                        End If

                        ' Columns and parameters come from the same children in the same order, so
                        ' their positions match.
                        headerString.Append("insert into " & tableName & "(" + GetColumnNameFromXmlNode(xte) & ") values (" + GetParmFromXml(xte) & ");")
                        If bFromFrontEnd = False And Not xte.Attributes("GenID8Remote").Any And Not IDColumnName = "" Then
                            headerString.Append("SET IDENTITY_INSERT " + tableName + " OFF; ")
                        End If
                        ' After this, the identity readback below runs only when bFromFrontEnd is
                        ' True and IDColumnName is still set.
                        If Not bFromFrontEnd Then
                            IDColumnName = ""
                        End If
                        ' The command text is the whole headerString, including any DELETE and
                        ' IDENTITY_INSERT statements added above, run as one batch.
                        sqlCommand = New SqlCommand(headerString.ToString, SQLConnection)
                        sqlCommand.Transaction = sqlTrans
                        ' This overload generates voucher numbers and character IDs for marked
                        ' columns and writes them into xte before the command runs.
                        AddParValue(xte, sqlCommand, sqlConnection, tableName, sqlTrans, tHash)
                        sqlCommand.Transaction = sqlTrans
                        sqlCommand.ExecuteNonQuery()

                        ' The new identity is read back, added as a child named by IDColumnName
                        ' unless GenID8Remote is set, and stored under KeyName for later FKey
                        ' children, so the forwarded XML carries the ID.
                        If IDColumnName <> "" Then
                            headerString = New StringBuilder()
                            headerString.Append("SELECT @@IDENTITY")
                            sqlCommand = New SqlCommand(headerString.ToString, SQLConnection)
                            sqlCommand.Transaction = sqlTrans
                            insertID = sqlCommand.ExecuteScalar.ToString()
                            If Not xte.Attributes("GenID8Remote").Any Then
                                xte.Add(New XElement(IDColumnName, insertID))
                            End If
                            If xte.Attributes("KeyName").Any Then
                                tHash.Add(xte.Attribute("KeyName").Value, insertID)
                                xte.Attributes("KeyName").Remove()
                            End If
                        End If

                    Case "update"
                        flgUpdateUsed = False
                        ' When bFromFrontEnd is True the update runs as given, with no existence
                        ' check and the ID column left in the SET list.
                        If bFromFrontEnd Then
                            headerString.Append("UPDATE " + tableName + " " + GetUpdateCommand(xte, "") + ";")
                        Else
                            ' Set Table Name.
                            If xte.Attributes("IDColumnName").Any Then
                                IDColumnName = xte.Attribute("IDColumnName").Value
                            Else
                                IDColumnName = ""
                            End If
                            ' Otherwise the update becomes an upsert: an existing row matching
                            ' Where is updated with the ID column left out of SET, and a missing
                            ' row is inserted with every column, under IDENTITY_INSERT when an ID
                            ' column is named and GenID8Remote is absent.
                            If CheckForUpdate(xte, sqlConnection, sqlTrans) Then
                                flgUpdateUsed = True
                                headerString.Append("UPDATE " + tableName + " " + GetUpdateCommand(xte, IDColumnName) + ";")
                            Else
                                If Not xte.Attributes("GenID8Remote").Any And Not IDColumnName = "" Then
                                    headerString.Append("SET IDENTITY_INSERT " + tableName + " ON; ")
                                End If

                                headerString.Append("INSERT INTO " + tableName + "(" + GetColumnNameFromXmlNode(xte) + ") values (" + GetParmFromXml(xte) + ");")

                                If Not xte.Attributes("GenID8Remote").Any And Not IDColumnName = "" Then
                                    headerString.Append("SET IDENTITY_INSERT " + tableName + " OFF; ")
                                End If

                            End If
                        End If
                        sqlCommand = New SqlCommand(headerString.ToString, SQLConnection)
                        sqlCommand.Transaction = sqlTrans
                        ' The ID column is excluded from parameters only when an UPDATE was built,
                        ' because GetUpdateCommand left it out; the INSERT path needs it as a
                        ' parameter.
                        AddParValue(xte, sqlCommand, tHash, IIf(flgUpdateUsed = True, IDColumnName, ""))
                        sqlCommand.ExecuteNonQuery()
                        ' And binds tighter than Or, so this reads (bFromFrontEnd And
                        ' previousTable <> tableName) Or strReturnKey = "From Display". For a
                        ' front-end batch Update A, Update A, Update B, the first A and the B are
                        ' expanded; previousTable also changes on inserts and deletes, so an
                        ' update right after an insert into the same table is not expanded.
                        If bFromFrontEnd And previousTable <> tableName Or strReturnKey = "From Display" Then
                            AddAllFieldToXML(xte, SQLConnection, sqlTrans)
                        End If

                    Case "delete"

                        ' Parameters are added for any column children, but an element from
                        ' AddXmlForDelete has only its Where child, so the statement then runs
                        ' with none.
                        headerString.Append("delete from " + tableName + " " + GetDeleteCommand(xte) + ";")
                        sqlCommand = New SqlCommand(headerString.ToString(), SQLConnection)
                        sqlCommand.Transaction = sqlTrans
                        AddParValue(xte, sqlCommand, tHash)
                        sqlCommand.ExecuteNonQuery()
                    Case "sp"
                        sqlCommand.CommandType = CommandType.StoredProcedure
                        sqlCommand.CommandText = tableName
                    ' A lowercase sql element comes from AddXmlForQuery.
                    Case "sql"
                        ' The element's text is run as it stands, with no parameters.
                        sqlCommand = New SqlCommand(xte.Value, SQLConnection)
                        sqlCommand.Transaction = sqlTrans
                        sqlCommand.ExecuteNonQuery()
                End Select
                previousTable = tableName
            Next
            ' Output1 is the ID stored under strReturnKey, or 0 when strReturnKey is empty or
            ' "From Display"; a key that was never stored gives Nothing from the Hashtable.
            If strReturnKey <> "" And strReturnKey <> "From Display" Then
                Output1 = tHash(strReturnKey)
            Else
                Output1 = 0
            End If
            'SQL Call
            If bFromFrontEnd = True And String.IsNullOrEmpty(sExportTableName) = False And String.IsNullOrEmpty(sExportTableColumnName) = False And String.IsNullOrEmpty(sEndPointColumnName) = False Then
                ' Only front-end batches with all three export names set are forwarded, and the
                ' XML sent already holds the generated IDs and resolved key values written into it
                ' above. It runs in the same transaction, so a SqlException there also rolls back
                ' the whole batch.
                SendDataToOutBox(xRoot.ToString, iMLDataType, sExportTableName, sExportTableColumnName, sEndPointColumnName, sqlTrans, SQLConnection, iCreateLocationID, iModifyLocationID, iForOrToLocationID, iFromLocationID)
            End If

            sqlTrans.Commit()
            SQLConnection.Close()

        Catch exSQL As SqlException
            ' Same handling as SaveDataToInbox: only SqlException rolls back the named transaction
            ' explicitly before rethrowing.
            sqlTrans.Rollback("MyTransaction")
            SqlContext.Pipe.Send("Error" & exSQL.Message)
            Throw
        Finally
            If Not (SQLConnection Is Nothing) Then
                SQLConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Queues a batch's XML for other locations by inserting one row per destination into
    ''' sExportTableName. Only root children with a Table attribute are forwarded: those for
    ''' productchildmaster go in one Sql document to every location except the Server table's
    ''' LocationID, the rest go in a second document to the locations selected for iMLDataType. Each
    ''' row gets an ID from GenerateSerialNumber on OutboxData and is written in the caller's
    ''' transaction.
    ''' </summary>
    Public Shared Sub SendDataToOutBox(ByVal strXMLData As String, ByVal iMLDataType As Integer, ByVal sExportTableName As String, ByVal sExportTableColumnName As String, ByVal sEndPointColumnName As String, ByVal myTransaction As SqlTransaction, ByVal sqlConnection As SqlConnection, ByVal iCreateLocationID As Integer, ByVal iModifyLocationID As Integer, ByVal iForOrToLocationID As Integer, ByVal iFromLocationID As Integer)

        ' Both arrays grow by one after each write into slot UBound - 1, so the filled entries are
        ' 0 to n-1 and the last two slots stay Nothing; the send loops skip those because a
        ' Nothing string equals "".
        Dim arrLocationServer(1) As String
        Dim arrLocationOnly(1) As String
        Dim i As Integer
        Dim sql As SqlCommand = Nothing
        Dim intLocationID As Integer = 0
        Dim intParentLocationID As Integer = 0
        Dim strServer As String = ""
        Dim flgSync As Boolean
        Dim flgRedirected As Boolean = False
        Dim dblSerialNumber As Double = 0

        Dim dr As SqlDataReader
        Dim sqlBuilder As StringBuilder

        ' Use LINQ select to split the rows of productchildmaster from those of the other tables
        Dim ListOfTables As IEnumerable(Of XElement) = XElement.Parse(strXMLData).Elements().Where(Function(x) x.Attribute("Table") IsNot Nothing)
        ' Table values are compared exactly, and AddXmlFor* lowercases table names. Passing the
        ' filtered elements to a new XElement copies them, since they already have a parent.
        Dim xElementProductChild As XElement = New XElement("Sql", ListOfTables.Where(Function(x) x.Attribute("Table").Value = "productchildmaster"))

        Dim xElementOtherTables As XElement = New XElement("Sql", ListOfTables.Where(Function(x) x.Attribute("Table").Value <> "productchildmaster"))

        If String.IsNullOrEmpty(sExportTableName) = False Then

            sqlBuilder = New StringBuilder

            ' Below Sql Stmt will fetch List of Servers for sending export data 
            If iMLDataType = -1 Then    ' For Branch Creation 
                ' Data type -1 selects every location in LocationMaster except the Server table's
                ' LocationID, ignoring DataSendChild.
                sqlBuilder.Append("SELECT L.LocationID, 0 AS SyncData, S.LocationID AS Parent " & _
                      "FROM  LocationMaster AS L , Server AS S WHERE S.LocationID <> L.LocationID " & _
                      "ORDER BY L.LocationID")
            Else
                ' The first half lists every location except the Server table's that is not among
                ' the DataSendChild rows with SyncData = 0 for this DataID under the server's
                ' DataSendID, tagged SyncData 0; the second half lists the DataSendChild rows with
                ' SyncData = 1 for this DataID, tagged 1. Parent is the Server table's LocationID
                ' in both, and rows are ordered by SyncData then LocationID.
                sqlBuilder.Append("SELECT LocationID, SyncData, Parent FROM (" & _
                        "SELECT L.LocationID, 0 AS SyncData, S.LocationID AS Parent " & _
                        "FROM LocationMaster AS L LEFT JOIN (" & _
                        "SELECT DS.LocationID " & _
                        "FROM Server AS S INNER JOIN (DataSendChild AS DS INNER JOIN LocationMaster AS L ON DS.DataSendID = L.DataSendID) " & _
                        "ON S.LocationID = L.LocationID WHERE SyncData = 0 AND " & _
                        "DataID = " & iMLDataType & ") AS D ON L.LocationID = D.LocationID, Server AS S " & _
                        "WHERE D.LocationID IS NULL AND L.LocationID <> S.LocationID " & _
                        "UNION ALL " & _
                        "SELECT DS.LocationID, 1 AS SyncData, S.LocationID AS Parent " & _
                        "FROM Server AS S INNER JOIN (DataSendChild AS DS INNER JOIN LocationMaster AS L ON DS.DataSendID = L.DataSendID) " & _
                        "ON S.LocationID = L.LocationID WHERE SyncData = 1 AND DataID = " & iMLDataType & " AND DS.LocationID <> S.LocationID" & _
                        ") AS X ORDER BY SyncData, LocationID")
            End If
            sql = New SqlCommand(sqlBuilder.ToString, sqlConnection)
            sql.Transaction = myTransaction
            dr = sql.ExecuteReader
            While (dr.Read)
                flgRedirected = False
                ' A row with the same LocationID as the row just before it is ignored.
                If intLocationID <> dr.GetValue(0) Then
                    intLocationID = dr.GetValue(0)
                    flgSync = dr.GetValue(1)
                    intParentLocationID = dr.GetValue(2)

                    Select Case iMLDataType
                        ' For data types from PrimaryMain to AcSub, a SyncData 1 row is kept when
                        ' the Parent location is iCreateLocationID or iModifyLocationID, and a
                        ' SyncData 0 row when the location is iForOrToLocationID or
                        ' iFromLocationID; every other data type keeps each row.
                        Case ML_DataType.PrimaryMain To ML_DataType.AcSub

                            If flgSync = True Then
                                If intParentLocationID = iCreateLocationID Or intParentLocationID = iModifyLocationID Then   ' If Export Location is one of the Import Location then
                                    flgRedirected = True
                                End If
                            Else
                                If intLocationID = iForOrToLocationID Or intLocationID = iFromLocationID Then   ' If Export Location is one of the Import Location then
                                    flgRedirected = True
                                End If

                            End If

                        Case ML_DataType.InsertNewLocationCreation, ML_DataType.ProductGrp, ML_DataType.ProductMaster
                            flgRedirected = True
                        Case Else
                            flgRedirected = True
                    End Select
                    If flgRedirected = True Then
                        ' Example: locations 3 and 7 fill {"3", "7", Nothing, Nothing}; UBound is
                        ' 3, so the send loop runs i = 0 to 2 and skips index 2.
                        arrLocationOnly(UBound(arrLocationOnly) - 1) = intLocationID
                        ReDim Preserve arrLocationOnly(UBound(arrLocationOnly) + 1)
                    End If

                End If
            End While

            dr.Close()
            ' Product child elements are sent to every location except the Server table's one
            ' regardless of the data type rules, and only when the batch has such elements.
            If xElementProductChild.HasElements = True Then
                sqlBuilder = New StringBuilder

                ' Below Sql Stmt will fetch List of Servers for sending export data 
                sqlBuilder.Append("SELECT L.LocationID, 0 AS SyncData, S.LocationID AS Parent " & _
                                      "FROM  LocationMaster AS L , Server AS S WHERE S.LocationID <> L.LocationID " & _
                                      "ORDER BY L.LocationID")

                sql = New SqlCommand(sqlBuilder.ToString, sqlConnection)
                sql.Transaction = myTransaction
                dr = sql.ExecuteReader
                While (dr.Read)
                    flgRedirected = False
                    If intLocationID <> dr.GetValue(0) Then
                        intLocationID = dr.GetValue(0)
                        flgSync = dr.GetValue(1)
                        intParentLocationID = dr.GetValue(2)


                        arrLocationServer(UBound(arrLocationServer) - 1) = intLocationID
                        ReDim Preserve arrLocationServer(UBound(arrLocationServer) + 1)


                    End If
                End While

                dr.Close()
                For i = 0 To UBound(arrLocationServer) - 1
                    If arrLocationServer(i) = "" Then
                        Continue For
                    End If
                    ' Each call increments the OutboxData counter, so every queued row gets a new
                    ' ID; the fractional part is intParentLocationID from the rows read, the
                    ' Server table's LocationID.
                    dblSerialNumber = GenerateSerialNumber(sqlConnection, "OutboxData", "ID", intParentLocationID, myTransaction)

                    sql = New SqlCommand("insert into " & sExportTableName & " (ID, " & sExportTableColumnName & ", LocationID) values(@ID, @sXml, @LocationID)", sqlConnection)
                    sql.Parameters.AddWithValue("@ID", dblSerialNumber)
                    sql.Parameters.AddWithValue("@sXml", xElementProductChild.ToString)
                    sql.Parameters.AddWithValue("@LocationID", arrLocationServer(i))

                    sql.Transaction = myTransaction

                    sql.ExecuteNonQuery()
                Next

            End If


            ' The other-tables document is queued for each selected location even when it has no
            ' children.
            For i = 0 To UBound(arrLocationOnly) - 1
                If arrLocationOnly(i) = "" Then
                    Continue For
                End If
                dblSerialNumber = GenerateSerialNumber(sqlConnection, "OutboxData", "ID", intParentLocationID, myTransaction)

                sql = New SqlCommand("insert into " & sExportTableName & " (ID, " & sExportTableColumnName & ", LocationID) values(@ID, @sXml, @LocationID)", sqlConnection)
                sql.Parameters.AddWithValue("@ID", dblSerialNumber)
                sql.Parameters.AddWithValue("@sXml", xElementOtherTables.ToString)
                sql.Parameters.AddWithValue("@LocationID", arrLocationOnly(i))

                sql.Transaction = myTransaction
                sql.ExecuteNonQuery()
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns the first Sql element of an XmlDocument, or, when there is none, appends an XML
    ''' declaration and a new Sql element to the document and returns that; the append path needs a
    ''' document with no root element yet.
    ''' </summary>
    Private Shared Function GetRootNode(ByVal xDoc As XmlDocument) As XmlNode
        ' First put in the first node too, this is to be used in the update function
        Dim xRoot As XmlNode
        ' Check for Header Tag. Add one if not present
        If xDoc.GetElementsByTagName("Sql").Count = 0 Then
            Dim xDeclaration As XmlDeclaration = xDoc.CreateXmlDeclaration("1.0", "utf-8", "")
            xDoc.AppendChild(xDeclaration)
            xRoot = xDoc.CreateNode(XmlNodeType.Element, "Sql", "")
            xDoc.AppendChild(xRoot)
        Else
            xRoot = xDoc.GetElementsByTagName("Sql").Item(0)
        End If
        Return xRoot
    End Function
    ''' <summary>
    ''' Turns each ColumnNameValue into a child element named by the lowercased column name with the
    ''' value as text, adding only the marker attributes that are set; AddParValue later acts on
    ''' these markers. The list is cleared at the end, so the caller can refill the same list for
    ''' the next element.
    ''' </summary>
    Public Shared Sub InsertDataIntoXMLNode(ByRef xElementNodeInsert As XElement, ByRef listColumnNameValue As IList(Of ColumnNameValue))
        Dim FieldCount As Integer = listColumnNameValue.Count()
        Dim i As Integer
        Dim FldNodeIns As XElement
        ' Fist add the Column Name other than key column 
        For i = 0 To FieldCount - 1
            FldNodeIns = New XElement(listColumnNameValue.Item(i).ColumnName.ToLower(), listColumnNameValue.Item(i).ColumnValue)
            ' The FKey value itself is never read; AddParValue only tests that the attribute
            ' exists.
            If listColumnNameValue.Item(i).FKey = True Then
                FldNodeIns.Add(New XAttribute("FKey", "Y"))
            End If
            If listColumnNameValue.Item(i).ColumnUserData <> "" Then
                FldNodeIns.Add(New XAttribute("UserData", listColumnNameValue.Item(i).ColumnUserData))
            End If
            ' Zero means unset for Base and NoOfChar, so these attributes are added only for
            ' non-zero values.
            If listColumnNameValue.Item(i).Base <> 0 Then
                FldNodeIns.Add(New XAttribute("Base", listColumnNameValue.Item(i).Base))
            End If

            If listColumnNameValue.Item(i).NoOfChar <> 0 Then
                FldNodeIns.Add(New XAttribute("NoOfChar", listColumnNameValue.Item(i).NoOfChar))
            End If

            ' VoucherID becomes the GenerateVchNumber value, which AddParValue passes to
            ' GenerateMemoID together with VourcherDate and VchYMD.
            If listColumnNameValue.Item(i).GenerateVchNumber = True Then
                FldNodeIns.Add(New XAttribute("GenerateVchNumber", listColumnNameValue.Item(i).VoucherID))
                FldNodeIns.Add(New XAttribute("VourcherDate", listColumnNameValue.Item(i).VoucherDate))
                FldNodeIns.Add(New XAttribute("VchYMD", listColumnNameValue.Item(i).VoucherYMD))
            End If

            ' Both attributes are written when either is non-empty, because AddParValue reads
            ' Suffix whenever Prefix exists.
            If listColumnNameValue.Item(i).Prefix <> "" Or listColumnNameValue.Item(i).Suffix <> "" Then
                FldNodeIns.Add(New XAttribute("Prefix", listColumnNameValue.Item(i).Prefix))
                FldNodeIns.Add(New XAttribute("Suffix", listColumnNameValue.Item(i).Suffix))

            End If
            xElementNodeInsert.Add(FldNodeIns)
        Next
        listColumnNameValue.Clear()

    End Sub
    ''' <summary>
    ''' Each AddXmlFor* method creates the Sql root when the caller's variable is Nothing and
    ''' returns it through ByRef, so a batch can start from a Nothing variable and grow one element
    ''' per call. This overload writes only the Table attribute, so SaveXmlData neither generates an
    ''' ID nor reads back an identity for it.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByRef listColumnNameValue As IList(Of ColumnNameValue))

        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If

        ' Insert node
        Dim xElementInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower()))
        InsertDataIntoXMLNode(xElementInsert, listColumnNameValue)
        xElement.Add(xElementInsert)
    End Sub
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal bGenerateGenID8RemoteLocation As Boolean, ByRef listColumnNameValue As IList(Of ColumnNameValue))

        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If

        Dim xElementInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower()))
        If Not String.IsNullOrEmpty(sIDColumnName) Then
            xElementInsert.Add(New XAttribute("IDColumnName", sIDColumnName))
        End If
        If Not String.IsNullOrEmpty(sKeyName) Then
            xElementInsert.Add(New XAttribute("KeyName", sKeyName))
        End If
        If bGenerateGenID8RemoteLocation Then
            xElementInsert.Add(New XAttribute("GenID8Remote", "Yes"))
        End If
        InsertDataIntoXMLNode(xElementInsert, listColumnNameValue)
        xElement.Add(xElementInsert)

    End Sub

    ''' <summary>
    ''' IDColumnName is always written here. With flgGenerateID, SaveXmlData fills that column with
    ''' a number from GenerateSerialNumber, since this overload never adds NoOfChar.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal flgGenerateID As Boolean, ByVal bGenerateID8RemoteLocation As Boolean, ByRef listColumnNameValue As IList(Of ColumnNameValue))

        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If

        Dim xElementInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower()), New XAttribute("IDColumnName", sIDColumnName))

        If Not String.IsNullOrEmpty(sKeyName) Then
            xElementInsert.Add(New XAttribute("KeyName", sKeyName))
        End If
        If flgGenerateID Then
            xElementInsert.Add(New XAttribute("GenerateID", "Yes"))
        End If
        If bGenerateID8RemoteLocation Then
            xElementInsert.Add(New XAttribute("GenID8Remote", "Yes"))
        End If
        InsertDataIntoXMLNode(xElementInsert, listColumnNameValue)
        xElement.Add(xElementInsert)

    End Sub

    ''' <summary>
    ''' With flgGenerateID and a non-zero iNoOfChar, SaveXmlData makes a character ID of that width
    ''' in radix iBase; with iNoOfChar 0 it makes a serial number instead.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal flgGenerateID As Boolean, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByRef listColumnNameValue As IList(Of ColumnNameValue))

        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If

        Dim xElementInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower()), New XAttribute("IDColumnName", sIDColumnName))

        If Not String.IsNullOrEmpty(sKeyName) Then
            xElementInsert.Add(New XAttribute("KeyName", sKeyName))
        End If
        If flgGenerateID Then
            xElementInsert.Add(New XAttribute("GenerateID", "Yes"))
        End If
        If iNoOfChar > 0 Then
            ' GetHashCode of an Integer-backed enum is its numeric value, so FourDigit is written
            ' as 4 and ThirtySix as 36.
            xElementInsert.Add(New XAttribute("NoOfChar", iNoOfChar.GetHashCode))
        End If
        If iBase > 0 Then
            xElementInsert.Add(New XAttribute("Base", iBase.GetHashCode))
        End If

        InsertDataIntoXMLNode(xElementInsert, listColumnNameValue)
        xElement.Add(xElementInsert)

    End Sub

    ''' <summary>
    ''' Marks an insert whose ChildID comes from GenerateChildID. When GenerateChildID is set,
    ''' SaveXmlData reads WhereCond, NoOfChar, Base, ProductID and LocationCode without checking for
    ''' them, so each must be present on the element.
    ''' </summary>
    Public Shared Sub AddXmlForInsert(ByRef xElement As XElement, ByVal sTableName As String, ByVal sIDColumnName As String, ByVal sKeyName As String, ByVal flgGenerateChildID As Boolean, ByVal strWhere As String, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByVal strProductID As String, ByVal strLocationCode As String, ByRef listColumnNameValue As IList(Of ColumnNameValue))

        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If

        Dim xElementInsert As New XElement("Insert", New XAttribute("Table", sTableName.ToLower()), New XAttribute("IDColumnName", sIDColumnName))

        If Not String.IsNullOrEmpty(sKeyName) Then
            xElementInsert.Add(New XAttribute("KeyName", sKeyName))
        End If
        If flgGenerateChildID Then
            xElementInsert.Add(New XAttribute("GenerateChildID", "Yes"))
        End If
        If iNoOfChar > 0 Then
            xElementInsert.Add(New XAttribute("NoOfChar", iNoOfChar.GetHashCode))
        End If
        If iBase > 0 Then
            xElementInsert.Add(New XAttribute("Base", iBase.GetHashCode))
        End If
        ' String.Length is used, so strWhere, strProductID and strLocationCode must not be
        ' Nothing.
        If strWhere.Length > 0 Then
            xElementInsert.Add(New XAttribute("WhereCond", strWhere))
        End If
        If strProductID.Length > 0 Then
            xElementInsert.Add(New XAttribute("ProductID", strProductID))
        End If
        If strLocationCode.Length > 0 Then
            xElementInsert.Add(New XAttribute("LocationCode", strLocationCode))
        End If

        InsertDataIntoXMLNode(xElementInsert, listColumnNameValue)
        xElement.Add(xElementInsert)

    End Sub

    ''' <summary>
    ''' Builds an Update element whose column children come first and whose Where child, holding
    ''' sWhereClause as CDATA, comes last, the order GetUpdateCommand needs. IDColumnName, when
    ''' given, is left out of the SET list by SaveXmlData when bFromFrontEnd is False and is used
    ''' for IDENTITY_INSERT when a missing row is inserted.
    ''' </summary>
    Public Shared Sub AddXmlForUpdate(ByRef xElement As XElement, ByVal sTableName As String, ByRef listColumnNameValue As IList(Of ColumnNameValue), ByVal sWhereClause As String, ByVal IDColumnName As String, Optional ByVal flgGenerateGenID8Remote As Boolean = False)

        Dim i As Integer
        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If

        Dim xElementUpdate As New XElement("Update", New XAttribute("Table", sTableName.ToLower()))
        If IDColumnName <> "" Then
            xElementUpdate.Add(New XAttribute("IDColumnName", IDColumnName))
        End If
        If flgGenerateGenID8Remote Then
            xElementUpdate.Add(New XAttribute("GenID8Remote", "Yes"))
        End If

        ' Fist add the Column Name other than key column 
        i = listColumnNameValue.Count
        InsertDataIntoXMLNode(xElementUpdate, listColumnNameValue)
        ' Add where cond
        xElementUpdate.Add(New XElement("Where", New XCData(sWhereClause)))
        xElement.Add(xElementUpdate)
        listColumnNameValue.Clear()
    End Sub

    ''' <summary>
    ''' A Delete element holds only its Where child, so GetDeleteCommand can take the element's
    ''' whole Value as the condition.
    ''' </summary>
    Public Shared Sub AddXmlForDelete(ByRef xElement As XElement, ByVal sTableName As String, ByVal sWhereClause As String)

        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If

        Dim xElementDelete As New XElement("Delete", New XAttribute("Table", sTableName.ToLower()))

        ' Add where cond
        xElementDelete.Add(New XElement("Where", New XCData(sWhereClause)))
        xElement.Add(xElementDelete)
    End Sub
    ''' <summary>
    ''' Adds a lowercase sql element whose text SaveXmlData executes verbatim; XML names are
    ''' case-sensitive, so it stays distinct from the Sql root.
    ''' </summary>
    Public Shared Sub AddXmlForQuery(ByRef xElement As XElement, ByVal sQuery As String)

        If xElement Is Nothing Then
            xElement = New XElement("Sql")
        End If

        Dim xElementQuery As New XElement("sql", sQuery)
        xElement.Add(xElementQuery)
    End Sub
    ''' <summary>
    ''' Draws the next number for a table and field from its AutoNumber row and tags it with the
    ''' location. The UPDATE and SELECT run as one batch in the caller's transaction, so the
    ''' incremented value is read back inside that transaction. Without a matching AutoNumber row
    ''' ExecuteScalar returns Nothing, which converts to 0.
    ''' </summary>
    Public Shared Function GenerateSerialNumber(ByVal SQLConnection As SqlConnection, ByVal strTableName As String, ByVal strFieldName As String, ByVal iLocationID As Integer, ByVal mytransaction As SqlTransaction) As Double
        Dim sqlCommand As SqlCommand = Nothing
        Dim iLastNumber As Integer = 0
        Dim dblSerialNumber As Double = 0
        Dim strNewSerialNumber As String = ""
        Dim strLocationID As String = CStr(iLocationID)
        Dim strSQL As New StringBuilder

        ' Get last number
        strSQL.Append("UPDATE AutoNumber SET LastNumber = LastNumber + 1 WHERE TableName = @TableName AND FieldName = @FieldName; ")
        strSQL.Append("SELECT LastNumber FROM AutoNumber WHERE TableName = @TableName AND FieldName = @FieldName")
        sqlCommand = New SqlCommand(strSQL.ToString, SQLConnection)
        sqlCommand.Parameters.AddWithValue("@TableName", If(strTableName, ""))
        sqlCommand.Parameters.AddWithValue("@FieldName", If(strFieldName, ""))
        sqlCommand.CommandTimeout = 600
        sqlCommand.Transaction = mytransaction
        iLastNumber = sqlCommand.ExecuteScalar

        ' Location IDs are padded to four digits so the fraction always has four places; IDs of
        ' four or more digits are used as they are. Val always reads "." as the decimal point.
        ' Example: LastNumber 234 and location 5 give "0005", Val(".0005") = 0.0005 and 234.0005;
        ' location 12345 gives 234.12345.
        Select Case strLocationID.Length
            Case 1
                strLocationID = "000" & strLocationID
            Case 2
                strLocationID = "00" & strLocationID
            Case 3
                strLocationID = "0" & strLocationID
        End Select

        ' Generate asd
        ' The return value of ASD is a double in which,
        ' The integer part represents the primary number and
        ' The fractional part represents the location in the form of 234.0323 wherein 0323 represents locationid
        dblSerialNumber = iLastNumber + Val("." & strLocationID)
        Return dblSerialNumber
    End Function

    ''' <summary>
    ''' Returns the next voucher number for iVoucherID: one more than the highest VchNumber in
    ''' strTableName within the numbering period of dtVoucherDate or with the same VCHIDYMD, but
    ''' never below the voucher's StartingNumber. The period comes from FormatMaster.FormatType,
    ''' reached through VoucherMaster.NumberSystemID.
    ''' </summary>
    Public Shared Function GenerateMemoID(ByVal SQLConnection As SqlConnection, ByVal strTableName As String, ByVal iVoucherID As Integer, ByVal dtVoucherDate As Date, ByVal strYMD As String, ByVal mytransaction As SqlTransaction) As Integer
        Dim cmd As SqlCommand = Nothing
        Dim iMemoNumber As Integer
        Dim iStartingNumber As Integer = 0
        Dim dr As SqlDataReader
        Dim strPrefix As String = ""
        Dim strFormatType As String = ""
        Dim strSQLStr As StringBuilder
        strSQLStr = New StringBuilder()
        strSQLStr.Append("SELECT VM.StartingNumber, VM.Prefix, FM.FormatType FROM VoucherMaster AS VM " & _
                    "INNER JOIN FormatMaster AS FM ON VM.NumberSystemID = FM.FormatID " & _
                    "WHERE VoucherID = " & iVoucherID)

        cmd = New SqlCommand(strSQLStr.ToString, SQLConnection)
        cmd.Transaction = mytransaction
        dr = cmd.ExecuteReader
        ' If several rows come back, the last one read wins.
        While (dr.Read())
            iStartingNumber = dr.GetValue(0)
            strPrefix = dr.GetString(1)
            strFormatType = dr.GetString(2)
        End While
        dr.Close()

        Dim strWhere As String = ""
        ' Yearly compares the year, Monthly the month and year, and Daily the date as mm/dd/yyyy
        ' text (style 101), which drops the time of day.
        Select Case strFormatType
            Case "Yearly"
                strWhere = "Year(VoucherDate) = Year(@VoucherDate)"
            Case "Monthly"
                strWhere = "Month(VoucherDate) = Month(@VoucherDate) AND Year(VoucherDate) = Year(@VoucherDate)"
            Case "Daily"
                strWhere = "CONVERT(Char(10), VoucherDate, 101) = CONVERT(char(10), @VoucherDate, 101) "
        End Select

        strSQLStr = New StringBuilder()

        strSQLStr.Append("SELECT ISNULL(MAX(VchNumber), 0) AS VchNumber FROM " & strTableName & " WHERE ((" & strWhere &
                    ") OR VCHIDYMD = @VchYMD) AND VoucherID = " & CStr(iVoucherID))
        cmd = New SqlCommand(strSQLStr.ToString, SQLConnection)
        cmd.Parameters.AddWithValue("@VchYMD", If(strYMD, ""))
        cmd.Parameters.AddWithValue("@VoucherDate", dtVoucherDate)
        cmd.Transaction = mytransaction
        ' ISNULL makes an empty period return 0, so the first voucher gets 1 before the
        ' StartingNumber floor is applied.
        iMemoNumber = cmd.ExecuteScalar + 1

        ' Example: StartingNumber 1000 with no earlier vouchers turns 1 into 1000; with 1005
        ' already used the result is 1006.
        If iMemoNumber < iStartingNumber Then
            iMemoNumber = iStartingNumber
        End If
        Return iMemoNumber
    End Function

    ''' <summary>
    ''' Returns either an existing ChildID from ProductChildMaster with "Old" appended, when the
    ''' caller's strWhere matches a row, or the next ChildID after the highest one for the same
    ''' ProductID and LocationCode. SaveXmlData tells the two apart by length: a result longer than
    ''' four characters means an existing row.
    ''' </summary>
    Public Shared Function GenerateChildID(ByVal SQLConnection As SqlConnection, ByVal strTableName As String, ByVal strColumnName As String, ByVal strWhere As String, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByVal strProductId As String, ByVal strLocationCode As String, ByVal mytransaction As SqlTransaction) As String
        Dim sqlCommand As SqlCommand = Nothing
        Dim strLastNumber As String = ""
        Dim strSql As New StringBuilder

        ' Get last number


        strSql.Append("SELECT ChildID FROM ProductChildMaster WHERE  " & strWhere)
        sqlCommand = New SqlCommand(strSql.ToString, SQLConnection)
        sqlCommand.Transaction = mytransaction
        ' ExecuteScalar returns Nothing when strWhere matches no row; that compares equal to ""
        ' and leads to generation.
        strLastNumber = sqlCommand.ExecuteScalar

        If strLastNumber = "" Then
            strSql = New StringBuilder
            ' MAX on this text column finds the highest only while all ChildIDs of one product and
            ' location have the same width, which the zero seed and ReturnNewNumber keep.
            strSql.Append("SELECT ISNULL(MAX(ChildID), '') FROM ProductChildMaster WHERE ProductID = @ProductID AND LocationCode = @LocationCode")
            sqlCommand = New SqlCommand(strSql.ToString, SQLConnection)
            sqlCommand.Parameters.AddWithValue("@ProductID", If(strProductId, ""))
            sqlCommand.Parameters.AddWithValue("@LocationCode", If(strLocationCode, ""))
            sqlCommand.Transaction = mytransaction

            strLastNumber = sqlCommand.ExecuteScalar
            ' No ChildID exists yet for this product and location, so the seed is iNoOfChar zeros
            ' and the first generated ID ends in 1 at that width.
            If strLastNumber = "" Then
                Select Case iNoOfChar
                    Case NoOfChar.OneDigit
                        strLastNumber = "0"
                    Case NoOfChar.TwoDigit
                        strLastNumber = "00"
                    Case NoOfChar.ThreeDigit
                        strLastNumber = "000"
                    Case NoOfChar.FourDigit
                        strLastNumber = "0000"
                    Case NoOfChar.FiveDigit
                        strLastNumber = "00000"
                    Case NoOfChar.SixDigit
                        strLastNumber = "000000"
                    Case NoOfChar.SevenDigit
                        strLastNumber = "0000000"
                    Case NoOfChar.EightDigit
                        strLastNumber = "00000000"
                    Case NoOfChar.NineDigit
                        strLastNumber = "000000000"
                    Case NoOfChar.TenDigit
                        strLastNumber = "0000000000"
                End Select
            End If


            ' Example in base 36: highest ChildID "000Z" gives "0010"; with no rows and FourDigit,
            ' the seed "0000" gives "0001".
            GenerateChildID = ReturnNewNumber(strLastNumber, iBase)

        Else

            GenerateChildID = strLastNumber & "Old"
        End If


    End Function

    ''' <summary>
    ''' Returns the next character ID for strField across the whole of strTable: the current maximum
    ''' incremented in radix iBase, or the first ID after an all-zero seed of width iNoOfChar when
    ''' the table has no value. MAX compares text, so it finds the largest only while every stored
    ''' value has the same width; for example "9" sorts above "10".
    ''' </summary>
    Public Shared Function GenerateCharID(ByVal SQLConnection As SqlConnection, ByVal strTable As String, ByVal strField As String, ByVal iNoOfChar As NoOfChar, ByVal iBase As Base, ByVal mytransaction As SqlTransaction) As String
        Dim sqlCommand As SqlCommand = Nothing
        Dim strLastNumber As String = ""

        Dim strSql As New StringBuilder

        ' Get last number
        strSql.Append("SELECT ISNULL(MAX(" & strField & "), '') AS LastNumber FROM " & strTable)
        sqlCommand = New SqlCommand(strSql.ToString, SQLConnection)
        sqlCommand.Transaction = mytransaction
        strLastNumber = sqlCommand.ExecuteScalar

        If strLastNumber = "" Then
            Select Case iNoOfChar
                Case NoOfChar.OneDigit
                    strLastNumber = "0"
                Case NoOfChar.TwoDigit
                    strLastNumber = "00"
                Case NoOfChar.ThreeDigit
                    strLastNumber = "000"
                Case NoOfChar.FourDigit
                    strLastNumber = "0000"
                Case NoOfChar.FiveDigit
                    strLastNumber = "00000"
                Case NoOfChar.SixDigit
                    strLastNumber = "000000"
                Case NoOfChar.SevenDigit
                    strLastNumber = "0000000"
                Case NoOfChar.EightDigit
                    strLastNumber = "00000000"
                Case NoOfChar.NineDigit
                    strLastNumber = "000000000"
                Case NoOfChar.TenDigit
                    strLastNumber = "0000000000"
            End Select
        End If

        GenerateCharID = ReturnNewNumber(strLastNumber, iBase)


    End Function

    ''' <summary>
    ''' Increments a string of digits in radix ibase using the digit table below, carrying from the
    ''' right like ordinary addition. Example in base 10: "0009" ends in 9, the highest digit, so
    ''' the result is ReturnNewNumber("000") + "0" = "001" + "0" = "0010". In base 36 "00AZ" becomes
    ''' "00B0".
    ''' </summary>
    Public Shared Function ReturnNewNumber(ByVal strLastNumber As String, ByVal ibase As Base) As String
        Dim arrList() As String
        Dim intCounter As Integer = 0
        Dim strNewID As String = ""
        Dim OrgValue As String = ""
        ' 36 slots, indices 0 to 35, so arrList(ibase - 1) stays in range for every Base value.
        ReDim arrList(35)
        arrList(0) = "0"
        arrList(1) = "1"
        arrList(2) = "2"
        arrList(3) = "3"
        arrList(4) = "4"
        arrList(5) = "5"
        arrList(6) = "6"
        arrList(7) = "7"
        arrList(8) = "8"
        arrList(9) = "9"
        arrList(10) = "A"
        arrList(11) = "B"
        arrList(12) = "C"
        arrList(13) = "D"
        arrList(14) = "E"
        arrList(15) = "F"
        arrList(16) = "G"
        arrList(17) = "H"
        arrList(18) = "I"
        arrList(19) = "J"
        arrList(20) = "K"
        arrList(21) = "L"
        arrList(22) = "M"
        arrList(23) = "N"
        arrList(24) = "O"
        arrList(25) = "P"
        arrList(26) = "Q"
        arrList(27) = "R"
        arrList(28) = "S"
        arrList(29) = "T"
        arrList(30) = "U"
        arrList(31) = "V"
        arrList(32) = "W"
        arrList(33) = "X"
        arrList(34) = "Y"
        arrList(35) = "Z"

        ' OrgValue keeps the full string, because strLastNumber is cut down to its last character
        ' next.
        OrgValue = strLastNumber
        strLastNumber = Right(strLastNumber, 1)
        ' The comparison with the radix's highest digit relies on digits sorting before letters.
        ' When every character is at the maximum, the recursion reaches an empty string, whose
        ' last character matches no table entry and yields "", so the value wraps to zeros of the
        ' same width: "99" in base 10 gives "00".
        If strLastNumber >= arrList(ibase - 1) Then

            ' Reset Last Digit to Zero and Increment previous 
            strNewID = ReturnNewNumber(Left(OrgValue, OrgValue.Length - 1), ibase) + arrList(0)
        Else
            For intCounter = 0 To UBound(arrList)
                ' The intCounter < UBound test keeps "Z" from reading past the table; a character
                ' at the radix maximum has already taken the carry branch above.
                If arrList(intCounter) = strLastNumber And intCounter < UBound(arrList) Then
                    strNewID = (Left(OrgValue, OrgValue.Length - 1) + arrList(intCounter + 1))
                    Exit For
                End If
            Next
        End If

        ReturnNewNumber = strNewID
    End Function

End Class
