Imports BraviRia

''' <summary>Rules of the shared module and the XML validator that the send and receive paths do not reach yet.</summary>
Public Class StandardTests
    Private Shared Function Table(ByVal name As String, ByVal ParamArray fields As String()) As XElement
        ' Builds an Insert element whose Table attribute is the name and which has one child per
        ' "field=value" pair, so "qty=1" becomes a qty element holding 1; a pair without "="
        ' throws when index 1 is read.
        Return New XElement("Insert", New XAttribute("Table", name), fields.Select(Function(f) New XElement(f.Split("="c)(0), f.Split("="c)(1))))
    End Function

    ''' <summary>A sale or sale return whose payment differs from the bill, and a voucher without amounts, are refused.</summary>
    <Theory>
    <InlineData(MLExportImportDataType.Sale, "saleheader", "salepayment", "Payment not Tally with Bil Amount")>
    <InlineData(MLExportImportDataType.SaleReturn, "salereturnheader", "salereturnpayment", "Payment not Tally with Bil Amount")>
    <InlineData(MLExportImportDataType.Receipt, "transactionmaster", "transactionchild", "There is no Debit Amount in the XML")>
    Public Sub ValidatorRefusesAMismatch(ByVal type As MLExportImportDataType, ByVal header As String, ByVal payment As String, ByVal refusal As String)
        ' Header rows have "header" replaced by "detail" (saleheader gives saledetail), while
        ' transactionmaster has no "header" and repeats. Payment rows total 100.00 against a bill
        ' of 100.40, so sales differ by 0.40, and the voucher rows carry no debit amount.
        Dim xml As New XElement("Sql", Table(header, "billamount=100.40"), Table(header.Replace("header", "detail"), "qty=1"),
                                Table(payment, "amount=100.00", "returnamount=0"), Table(payment, "amount=0", "returnamount=0"))
        ' Assert.Throws passes only when the exception is exactly Exception, not a derived type.
        Dim ex = Assert.Throws(Of Exception)(Function() New XMLValidator().ValidateXML(xml, type))
        Assert.Equal(refusal, ex.Message)
    End Sub

    <Fact>
    Public Sub IsIPAcceptsADottedAddressOnly()
        Assert.True(IsIP("192.168.10.20"))
        ' 256 is above the 0 to 255 range of an octet.
        Assert.False(IsIP("192.168.10.256"))
        Assert.False(IsIP("192.168.10.20."))
        Assert.False(IsIP("host.example"))
    End Sub

    <Fact>
    Public Sub NextNumberFollowsTheLastOne()
        Using site As New Site("nextnumber")
            ' ReturnNextNumber finds its database through the shared table, so the connection
            ' string has to be stored before the first call.
            HashTableAddOrUpdate(HTKey.ConnectionString, site.ConnectionString)
            ' An empty table starts at 00001. After 00019 is stored the result is 00020, so the
            ' number is raised by one and kept zero-padded to five digits.
            Assert.Equal("00001", ReturnNextNumber("LocationMaster", "LocationCode"))
            site.Exec("INSERT INTO LocationMaster (LocationID, LocationCode, LocationName) VALUES (1, '00019', 'HeadOffice')")
            Assert.Equal("00020", ReturnNextNumber("LocationMaster", "LocationCode"))
        End Using
    End Sub
End Class
