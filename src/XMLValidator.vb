''' <summary>
''' Checks an imported XML document against rules chosen by its data type and throws an exception
''' describing the first problem it finds. If nothing fails, it returns True. ValidateXML gathers
''' the direct children that carry a Table attribute and passes that one sequence to every private
''' helper. Each helper filters the sequence by a lowercased table name. Voucher checks run first,
''' then the header, detail and payment table checks, and, for sales, a comparison of bill total
''' against payment total. Delete documents skip the checks that only concern inserted or updated
''' rows.
''' </summary>
Public Class XMLValidator
    Public Function ValidateXML(ByVal xElement As XElement, Optional ByVal iXMLDataType As MLExportImportDataType = -1) As Boolean
        Dim bDelete As Boolean = False
        Dim xElementTrans As IEnumerable(Of XElement)
        ' A document counts as a delete only when it has a Delete child and no Update child, so a
        ' document with both is validated as an update.
        If xElement.Element("Delete") IsNot Nothing AndAlso xElement.Element("Update") Is Nothing Then
            bDelete = True
        End If
        ' The helpers read x.Attribute("Table").Value with no null check, which works only because
        ' this filter drops every child without that attribute.
        xElementTrans = From x As XElement In xElement.Elements Where x.Attribute("Table") IsNot Nothing
        ' An XML with no tagged children fails here, whatever its data type.
        If xElementTrans.Count = 0 Then
            Throw New Exception("XML is missing tables")
        End If

        Dim xElementSQLTrans As New XElement("Sql", From x As XElement In xElementTrans Where x.Attribute("Table").Value = "productchildmaster")
        Dim xElementSQLMaster As New XElement("Sql", From x As XElement In xElementTrans Where x.Attribute("Table").Value <> "productchildmaster")

        Select Case iXMLDataType
            Case MLExportImportDataType.Receipt, MLExportImportDataType.Payment, _
                MLExportImportDataType.Journal, MLExportImportDataType.DebitNote, _
                MLExportImportDataType.CreditNote, MLExportImportDataType.AccountOpening
                ChkAccountTransaction(xElementTrans, iXMLDataType, bDelete)
            ' These types and ProductionConsumption have empty branches, so for them only the
            ' table-presence check above applies.
            Case MLExportImportDataType.AccountMaster
            Case MLExportImportDataType.CustomerMaster
            Case MLExportImportDataType.InventoryMaster
            Case MLExportImportDataType.ProductionConsumption
            Case MLExportImportDataType.OpeningStock
                ' The helper lowercases the name given here but compares the attribute value as
                ' written, so Table="purchaseheader" matches while Table="PurchaseHeader" would
                ' not.
                ChkTableExist(xElementTrans, "PurchaseHeader", 1, "Opening Master")
                ChkTableExist(xElementTrans, "PurchaseDetail", 1, "Opening Child")
                ' A delete needs only header and detail rows; product child rows are required just
                ' for inserts and updates.
                If bDelete Then
                    Exit Select
                End If
                ChkTableExist(xElementTrans, "ProductChildMaster", 1, "Product Child Master")
            Case MLExportImportDataType.PurchaseOrder
                ChkTableExist(xElementTrans, "PurchaseOrderHeader", 1, "Purchase Order Master")
                ChkTableExist(xElementTrans, "PurchaseOrderDetail", 1, "Purchase Order Child")
                If bDelete Then
                    Exit Select
                End If
                ChkTableExist(xElementTrans, "ProductChildMaster", 1, "Product Child Master")

            Case MLExportImportDataType.Purchase
                'Validate Purchase Table
                ChkAccountTransaction(xElementTrans, iXMLDataType, bDelete)

                ChkTableExist(xElementTrans, "PurchaseHeader", 1, "Purchase Master")
                ChkTableExist(xElementTrans, "PurchaseDetail", 1, "Purchase Child")
                If bDelete Then
                    Exit Select
                End If
                ChkTableExist(xElementTrans, "ProductChildMaster", 1, "Product Child Master")
            Case MLExportImportDataType.PurchaseReturn
                'Validate Purchase Return Table
                ChkAccountTransaction(xElementTrans, iXMLDataType, bDelete)
                ChkTableExist(xElementTrans, "PurchaseReturnHeader", 1, "Purchase Return Master")
                ChkTableExist(xElementTrans, "PurchaseReturnDetail", 1, "Purchase Return Child")
            Case MLExportImportDataType.SaleOrder
                'Validate Sale Order Table
                ChkAccountTransaction(xElementTrans, iXMLDataType, bDelete)
                ChkTableExist(xElementTrans, "SaleOrderHeader", 1, "Sale Order Master")
                ChkTableExist(xElementTrans, "SaleOrderDetail", 1, "Sale Order Child")
            Case MLExportImportDataType.Sale
                'Validate Sale Table
                ChkAccountTransaction(xElementTrans, iXMLDataType, bDelete)
                ChkTableExist(xElementTrans, "SaleHeader", 1, "Sale Master")
                ChkTableExist(xElementTrans, "SaleDetail", 1, "Sale Child")
                ' The payment table is required even for deletes, although the totals below are
                ' skipped for them.
                ChkTableExist(xElementTrans, "SalePayment", 1, "Sale Payment")
                If bDelete Then
                    Exit Select
                End If
                ' For example, bill 100 against payment Amount 120 and ReturnAmount 20 gives
                ' 100 = 120 - 20 and passes.
                If ReturnField(xElementTrans, "SaleHeader", "BillAmount") <> ReturnField(xElementTrans, "SalePayment", "Amount") - ReturnField(xElementTrans, "SalePayment", "ReturnAmount") Then
                    Throw New Exception("Payment not Tally with Bil Amount")
                End If
            Case MLExportImportDataType.SaleRestaurant
                'Validate Sale Table
                ChkTableExist(xElementTrans, "SaleHeader", 1, "Sale Master")
                ChkTableExist(xElementTrans, "SaleDetail", 1, "Sale Child")
            Case MLExportImportDataType.SaleReturn
                'Validate Sale Return Table
                ChkAccountTransaction(xElementTrans, iXMLDataType, bDelete)
                ChkTableExist(xElementTrans, "SaleReturnHeader", 1, "Sale Return Master")
                ChkTableExist(xElementTrans, "SaleReturnDetail", 1, "Sale Return Child")
                ChkTableExist(xElementTrans, "SaleReturnPayment", 1, "Sale Payment")
                If bDelete Then
                    Exit Select
                End If
                If ReturnField(xElementTrans, "SaleReturnHeader", "BillAmount") <> ReturnField(xElementTrans, "SaleReturnPayment", "Amount") - ReturnField(xElementTrans, "SaleReturnPayment", "ReturnAmount") Then
                    Throw New Exception("Payment not Tally with Bil Amount")
                End If
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Throws when fewer than iMinCount elements have the table name. For example, iMinCount 2 with
    ''' one transactionchild row gives the "No of Transaction" message, while a missing table at
    ''' iMinCount 1 names strDisplayString.
    ''' </summary>
    Private Sub ChkTableExist(ByVal xElement As IEnumerable(Of XElement), ByVal strTableName As String, ByVal iMinCount As Int32, Optional ByVal strDisplayString As String = "")
        Dim TableCount As IEnumerable(Of XElement) = From x As XElement In xElement Where x.Attribute("Table").Value = strTableName.ToLower
        If TableCount.Count < iMinCount Then
            If iMinCount = 1 Then
                Throw New Exception(strDisplayString & " Table is not present in XML")
            Else
                Throw New Exception("No of Transaction not appropriate in XML")
            End If
        End If
    End Sub
    ''' <summary>
    ''' This overload only reports presence and never throws; ChkAccountTransaction uses it to
    ''' decide whether voucher rules apply at all.
    ''' </summary>
    Private Function ChkTableExist(ByVal xElement As IEnumerable(Of XElement), ByVal strTableName As String) As Boolean
        Dim TableElements As IEnumerable(Of XElement) = From x As XElement In xElement Where x.Attribute("Table").Value = strTableName.ToLower
        If TableElements.Count = 0 Then
            Return False
        End If
        Return True
    End Function
    Private Sub ChkFieldExist(ByVal xElement As IEnumerable(Of XElement), ByVal strfieldName As String, ByVal strDisplayString As String)
        ' Elements on the sequence looks under every table element, not one table, so a matching
        ' field in any table satisfies the check.
        Dim xFields As IEnumerable(Of XElement) = xElement.Elements(strfieldName.ToLower)
        If Not xFields.Any Then
            Throw New Exception("There is no " & strDisplayString & " in the XML")
        End If
    End Sub
    ''' <summary>
    ''' Sums strField1 over all rows of the first table and strField2 over all rows of the second.
    ''' For example, child rows with debit 100 and 0 and credit 0 and 100 give 100 = 100 and pass.
    ''' </summary>
    Private Sub ChkTwoFieldTotal(ByVal xElement As IEnumerable(Of XElement), ByVal strField1Table As String, ByVal strField2Table As String, ByVal strField1 As String, ByVal strField2 As String, ByVal strField1DisplayString As String, ByVal strField2DisplayString As String)
        Dim Field1Element As IEnumerable(Of XElement) = From x As XElement In xElement Where x.Attribute("Table").Value = strField1Table.ToLower
        Dim Field2Element As IEnumerable(Of XElement) = From x As XElement In xElement Where x.Attribute("Table").Value = strField2Table.ToLower
        ' Decimal.Parse uses the current culture and throws on empty or non-numeric text, so a
        ' blank amount field stops validation with a parse error.
        Dim Field1Sum As Decimal = (From x As XElement In Field1Element.Elements(strField1.ToLower) Select Decimal.Parse(x.Value)).Sum()
        Dim Field2Sum As Decimal = (From x As XElement In Field2Element.Elements(strField2.ToLower) Select Decimal.Parse(x.Value)).Sum()
        If Field1Sum <> Field2Sum Then
            Throw New Exception(strField1DisplayString & " do not match " & strField2DisplayString)
        End If
    End Sub
    Private Function ReturnField(ByVal xElement As IEnumerable(Of XElement), ByVal strTable As String, ByVal strField As String) As Decimal
        Dim xElementTable As IEnumerable(Of XElement) = From x As XElement In xElement Where x.Attribute("Table").Value = strTable.ToLower
        ' Sum of an empty sequence is 0, so a missing table or field yields 0 rather than an
        ' error. A sale with no ReturnAmount field then compares BillAmount with Amount alone.
        Return (From x As XElement In xElementTable.Elements(strField.ToLower) Select Decimal.Parse(x.Value)).Sum()
    End Function

    ''' <summary>
    ''' Voucher rules apply only when a transactionmaster table exists. The master must be present,
    ''' and the child count depends on the type. Unless this is a delete, debit and credit fields
    ''' must exist and, except for opening balances, total to the same amount.
    ''' </summary>
    Private Sub ChkAccountTransaction(ByVal xElement As IEnumerable(Of XElement), ByVal iXMLDataType As MLExportImportDataType, ByVal bDeleteXML As Boolean)
        Dim bIsTranExist As Boolean = ChkTableExist(xElement, "TransactionMaster")
        If bIsTranExist Then
            ChkTableExist(xElement, "TransactionMaster", 1, "Account Voucher Master")
            ' Opening entries and deletes need one child row; every other voucher needs at least
            ' two, which leaves room for a debit side and a credit side.
            ChkTableExist(xElement, "TransactionChild", IIf(iXMLDataType = MLExportImportDataType.AccountOpening Or bDeleteXML, 1, 2), "Account Voucher Child")
            If bDeleteXML = False Then
                ChkFieldExist(xElement, "DebitAmount", "Debit Amount")
                ChkFieldExist(xElement, "CreditAmount", "Credit Amount")
                ' Opening balances may carry unequal debit and credit totals, so the balance check
                ' is skipped for them.
                If iXMLDataType <> MLExportImportDataType.AccountOpening Then
                    ChkTwoFieldTotal(xElement, "TransactionChild", "TransactionChild", "DebitAmount", "CreditAmount", "Debit Amount", "Credit Amount")
                End If
            End If
        End If
    End Sub
End Class
