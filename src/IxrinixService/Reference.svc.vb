' Defines the record kinds that the service operations take as their iMLDataType argument. The
' data contract serializer writes the enum under the name and namespace given in its attribute.
' Each member carries EnumMember, so values travel by member name rather than by number, and only
' the listed numbers are valid on the wire.
Namespace IxrinixService

    ''' <summary>
    ''' The contract Name and Namespace must match what the service side publishes. If either
    ''' changes, the two ends no longer agree on the type and values fail to deserialize.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"), _
     Global.System.Runtime.Serialization.DataContractAttribute(Name:="GlobalHashTable.MLExportImportDataType", [Namespace]:="http://schemas.datacontract.org/2004/07/IxrinixService.Common")> _
    Public Enum GlobalHashTableMLExportImportDataType

        ''' <summary>
        ''' Master is the only negative member, so a range check such as value &gt;= 0 excludes it.
        ''' </summary>
        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        Master = -1

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        AccountingVoucher = 0

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        OpeningVoucherAccounts = 1

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        CustomerService = 2

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        RateChange = 3

        ''' <summary>
        ''' Numbering jumps from 3 to 6 here and later skips 19 and 21. Casting 4, 5, 19 or 21 to
        ''' this type compiles, but the serializer rejects a value that has no EnumMember, so a call
        ''' carrying one fails when it is sent.
        ''' </summary>
        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        PhysicalStock = 6

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        StockJournal = 7

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        Purchase = 8

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        PurchaseReturn = 9

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        Sale = 10

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        SaleReturn = 11

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        StockTransfer = 12

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        OpeningStock = 13

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        SaleOrder = 14

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        PurchaseOrder = 15

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        InventoryMaster = 16

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        AccountMaster = 17

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        CustomerMaster = 18

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        SaleRestaurant = 20

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        RecdFromCustomer = 22

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        IssueToJobber = 23

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        RecdFromJobber = 24

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        IssueToCustomer = 25

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        PurchaseChallan = 26

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        PurchaseChallanReturn = 27

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        SaleChallan = 28

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        SaleChallanReturn = 29

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        StockTransferOrder = 30

        <Global.System.Runtime.Serialization.EnumMemberAttribute()> _
        WorkOrder = 31
    End Enum

End Namespace
