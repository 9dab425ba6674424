Imports System.Management
Imports System.Xml.Serialization
Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.IO.Compression
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.SqlClient
Imports nsoftware.IPWorksSSL
Imports Microsoft.Win32
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization

Public Module mdlStandard

    ''' <summary>
    ''' Shared Enterprise Library Database handle. None of the database methods below use it; they
    ''' all build their connection from the ConnectionString entry of GLOBAL_HashTable or from a
    ''' string they build themselves.
    ''' </summary>
    Public cnData As Database
    ''' <summary>
    ''' xElementTemp is shared scratch space. GetOptionData and CreateWhereConditionFromXML both
    ''' parse into it and call RemoveAll when they finish, so its content only lasts for one call.
    ''' </summary>
    Public xElement, xElementTemp As XElement
    ''' <summary>
    ''' Declared as String but initialised with the number 0, so it starts as the text "0".
    ''' </summary>
    Public globalSplashTimer As String = 0
    ''' <summary>
    ''' Module-level array that CreateOutBoxXMLForDependency fills from FindComputedColumn for each
    ''' table. FindComputedColumn works on a local array of the same name, which hides this one
    ''' inside it.
    ''' </summary>
    Private arrIsComputed(1) As String
    ''' <summary>
    ''' Shared SQL parameter list. AutoNumber passes this list to clsDataAccess.ExecuteDataSet
    ''' unchanged; it neither clears it nor adds to it.
    ''' </summary>
    Public list As New List(Of System.Data.SqlClient.SqlParameter)
    Public list1 As New List(Of System.Data.SqlClient.SqlParameter)
    Public list2 As New List(Of System.Data.SqlClient.SqlParameter)
    Public SaveTransferData As Integer = 0
    Public Sendrequest As Boolean = True
    Public Recdrequest As Boolean = True
    Public TimerOnOff As Boolean = True
    Public ReceiveOnOff As Boolean = True
    Public LinkURLOnOff As Boolean = True
    Public APIURLOnOff As Boolean = True
    ''' <summary>
    ''' Shared list of column name and value pairs. CreateOutBoxXMLForDependency adds one entry for
    ''' each non-computed column of each row before handing the list to
    ''' clsXmlUtility.AddXmlForUpdate.
    ''' </summary>
    Public listColumnNameValue As New List(Of ColumnNameValue)
    ''Variable used for ML Form referencing
    Public iLoopCounter As Integer = 0
    Public ErrorTimerTop As Integer = 0
    Public ErrorTimerCount As Integer = 0
    Public isMessageShow As Boolean = False
    Public blnSendStart As Boolean = False
    Public blnReciveStart As Boolean = False
    Public blnLinkURLStart As Boolean = False

#Region "Product Information Related"


#End Region

#Region "Version Related"

    ''' <summary>
    ''' The two exe versions are Doubles, so they compare numerically. The three string constants
    ''' hold the same release in dotted four-part form.
    ''' </summary>
    Public Const MLExeVersion As Double = 8.0006
    Public Const ProductVersion As String = "8.0.2.0006"
    Public Const AssemblyVersion As String = "8.0.2.0006"
    Public Const FileVersion As String = "8.0.2.0006"
    Public Const POSExeVersion As Double = 1

#End Region

    '******------ RestaurantMod 'Declaration Starts ------******' '

    ''Menu 'Declaration
    Public fsoFile As New Scripting.FileSystemObject
    ''' <summary>
    ''' Fixed column positions 0 to 13 of a menu grid row, one per field. Changing a value moves the
    ''' column that field is read from.
    ''' </summary>
    Public Const Menu_iRowHeading As Integer = 0
    Public Const Menu_iCellImage As Integer = 1
    Public Const Menu_iMenuCaption As Integer = 2
    Public Const Menu_iChildMenuID As Integer = 3
    Public Const Menu_iParentMenuID As Integer = 4
    Public Const Menu_iFormName As Integer = 5
    Public Const Menu_iFormTag As Integer = 6
    Public Const Menu_iMoveCursor As Integer = 7
    Public Const Menu_iShortcutKey As Integer = 8
    Public Const Menu_iDisplayOrder As Integer = 9
    Public Const Menu_iGrouping As Integer = 10
    Public Const Menu_iQuery As Integer = 11
    Public Const Menu_ImageName As Integer = 12
    Public Const Menu_iMenuCaptionOriginal As Integer = 13    'RestaurantMod-V14.0
    Public key As New System.Security.Cryptography.DESCryptoServiceProvider
    ''' <summary>
    ''' LOCALE_SSHORTDATE is the Win32 locale-info type for the short date pattern.
    ''' SetDateSettingsOnProgramEnd passes it to SetLocaleInfo.
    ''' </summary>
    Public Const LOCALE_SSHORTDATE As Integer = &H1F
    ''' <summary>
    ''' Bound to the ANSI ("A") kernel32 entry points, so the String arguments are marshalled as
    ''' ANSI text. GetLocaleInfo fills sLCData with up to lBufferLength characters.
    ''' </summary>
    Public Declare Function GetLocaleInfo Lib "kernel32" Alias _
         "GetLocaleInfoA" (ByVal lLocale As Integer, ByVal lLocaleType As Integer, ByVal sLCData As String, ByVal lBufferLength As Integer) As Integer

    ''' <summary>
    ''' The standard Win32 locale ID meaning the current user's default locale.
    ''' </summary>
    Public Const LOCALE_USER_DEFAULT As Long = &H400&
    ''' <summary>
    ''' GetSystemDefaultLCID returns the system default locale ID. SetDateSettingsOnProgramEnd
    ''' writes the short date pattern to that locale, not to the user locale.
    ''' </summary>
    Public Declare Function GetSystemDefaultLCID Lib "kernel32" () As Integer
    Private Declare Function SetLocaleInfo Lib "kernel32" Alias "SetLocaleInfoA" (ByVal Locale As Integer, ByVal LCType As Integer, ByVal lpLCData As String) As Boolean

    ''' <summary>
    ''' The standard Win32 message and broadcast target used to tell all top-level windows that a
    ''' system setting has changed.
    ''' </summary>
    Private Const WM_SETTINGCHANGE As Integer = &H1A
    Private Const HWND_BROADCAST As Long = &HFFFF&

    ''' <summary>
    ''' GLOBAL_strOldDateSettings holds the short date pattern that SetDateSettingsOnProgramEnd
    ''' writes back. GLOBAL_lngLocal receives the locale ID that pattern is written to.
    ''' </summary>
    Public GLOBAL_strOldDateSettings As String
    Public GLOBAL_lngLocal As Long

    Public threadKOTTimer As System.Threading.Thread
    Public flgDisplaySelect, flgDisplaySelect4Master As Boolean

    Public ViewId As Integer
    Public CurrentCalRow As Integer

    Public Const Const_TIPAccount As Integer = 10

    Public Enum SoftwareVersion As Integer
        Demo12 = 0
        Demo = 1
        Express = 2
        Standard = 3
        Enterprise = 4
        Professional = 8
    End Enum

    ''' <summary>
    ''' Option IDs as stored in option XML. GetOptionData compares the numeric suffix of each
    ''' element name with one of these values, so each number must match the stored ID exactly.
    ''' Members are not in numeric order (the FTP entries 344 to 431 sit after 629) and the values
    ''' have gaps, so every new member needs an explicit value.
    ''' </summary>
    Public Enum OptionID As Integer

        DefaultAccountID = 2
        DefaultWarehouseID = 105
        RoundingLimit = 144

        'Advanced Rest Feature
        Menu3ID = 173
        MOP = 228
        EffectiveTime3 = 331

        'Added for TIP Entry
        TIPMOP = 394
        TIPAccountID = 395

        AskBeforeSavingTransaction = 441
        PrintingType = 443
        AutoPrintTransaction = 445
        AutoPreviewTransaction = 447

        'Sale  RestaurantPOS V14.0
        SalesOperationType = 452
        CreditSaleLimit = 454
        NoOfPerson = 456
        GeneratePointIfDiscountGiven = 458
        SelectCustomerAtPOS = 462
        AllowNegativeStock = 464

        PrintCoupon = 466
        Menu1ID = 468
        Menu2ID = 470
        PrintKOT = 472
        EffectiveTime1 = 474
        EffectiveTime2 = 475

        'Purchase RestaurantPOS V14.0
        AuotFillLastPrice = 476
        AutoFillLastMatrix = 478
        SalePriceRO = 480
        TableSectionID = 482

        PrintSeparator = 484
        SupplierSpecificPR = 486

        'Physical Stock
        ComparePhysicalStockWith = 488
        PhysicalStockInputCategory = 490

        'prepaid Card Deposit
        CardDeposit = 492
        CardValidity = 493

        'Account Settings
        DefaultPriceList = 508

        MiniStatementFormat = 559

        'Return 
        PrintOnRefund = 561

        NumericProductID = 574
        MethodOfCommunication = 576
        AllowModificationAtOtherLocation = 578

        'Global Setting
        ConsolidateSaleVchToAccount = 580
        DigitAfterDecimalQty = 586

        'InventoryEntry
        SkipTender = 601


        'Column Display Fix
        DisplayStockCol = 603
        DisplayStockTypeCol = 605
        DisplayWarehousecol = 607
        DisplaySalesPersonCol = 609
        DisplayMRPCol = 611
        DisplayAutoDiscCol = 613
        DisplayManualdiscCol = 615
        DisplayFinalDiscCol = 617
        DisplayTaxNameCol = 619
        DisplayTaxPercCol = 621
        DisplayTaxAmtCol = 623

        ActivatePrepaid = 625
        AutoRoundOff = 627

        AutoPrintBarcode = 629
        FTPAddress = 344
        FTPUserName = 345
        FTPPassword = 346
        FTPPort = 430
        FTPAuthentication = 431


        Header1 = 656
        Header2 = 657
        Header = 648 '"Report Header"
        DocumentTitle = 649 '"Document Title"
        Footer = 650 ' "Report Footer"
        FormatFiles = 651 '"Format Files"
        PrintMultipleFormatAsk = 652
        NoOfCopy = 654
        PrintLogoFileName = 655
        Footer1 = 658
        Footer2 = 659

        PrintMemoTime = 660
        PrintDescription1Line = 662
        PrintItemCode = 664
        PrintItemCodeType = 666
        PrintItemizedDiscount = 668
        PrintItemizedTax = 670
        PrintItemRemarks = 672
        PrintMatrixDetail = 674
        PrintSalesPerson = 676
        PrintSubtotal = 678
        PrintExchangeTotal = 680
        PrintTenderAndReturnAmount = 682
        PrintMOPDetail = 684
        PrintNetSavingOnBill = 686
        PrintTaxAnalysis = 688
        PrintAmountInWord = 690

        PrintGatePass = 692
        PrintEarnedPoint = 694
        PrintTotalPoint = 696
        PrintCustomerName = 698
        PrintCardID = 700
        PrintCustomerAddress = 702
        PrintDeliverydetails = 704
        PrintOrderOfItem = 706
        PrintDecimalPlaceQty = 708
        PrintMemoIDBarcode = 710

        PrintTableNumber = 712
        PrintKOTNumberOnBill = 714

        PrintKOTHeading = 716
        PrintSeparatorOnKOT = 717
        PrintGroupingOn = 719
        PrintSeparatorOnGrouping = 721
        PrintDateTimeOnKOT = 723
        PrintMemoIDOnKOT = 725

        PrintCounterDetailOnCoupon = 727


        NoOfCols = 729
        NoOfLinesAfterPrint = 730
        CutPaperAfterPrint = 731
        OpenDrawer = 733
        PrintLogo = 735

        DisplayMode = 737
        BlinkRate = 739
        NoOfLines = 740
        TotalCharacter = 741
        DecimalInRate = 742

        PrintNumberOfCustomer = 744
        PrintMultipleFormat = 752
        BarcodeHeader = 763
        BarcodeLogoFile = 764
        BarcodeFormatFile = 765
        BarcodeNoOfCopy = 766
        PrintHeaderOption = 783

        RemoteDataService = 1792

        FTPDirectory = 1524
    End Enum

    ''' <summary>
    ''' Every member has an explicit value. They run 1 to 4, then 76 upwards, and 107 to 123 are
    ''' unused.
    ''' </summary>
    Public Enum OptionType
        'Mind The Gap
        VoucherOption = 1

        LocationOption = 2
        UserOption = 3
        PrintOption = 4

        UserOptionReport = 76
        SalesOption = 77
        PrepaidOption = 78
        PurchaseOption = 79
        PurchaseReturnOption = 80
        PhysicalStockOption = 81
        CRMOption = 82

        GlobalOption = 83

        PrintOptionPOS = 84
        PrintOptionWindows = 85

        DeviceOption = 86

        ReceiptVoucherOption = 87
        PaymentVoucherOption = 88

        ReportOption = 89

        ContraVoucherOption = 90

        'Accounts Printing Options ReportTitle
        AccLedgerOption = 91
        AccCashBookOption = 92
        AccBankBookOption = 93
        AccTrialBalanceOption = 94
        AccProfitLossOption = 95
        AccBalanceSheetOption = 96
        AccCashTrialOption = 97
        AccConfirmationOption = 98
        AccDayBookOption = 99
        AccGroupLedgerOption = 100
        AccJournalOption = 101
        AccDebitNoteOption = 102
        AccPaymentDueListOption = 103
        AccMoneyReceiptOption = 104
        AccPaymentLetterOption = 105

        JournalVoucherOption = 106

        PrintOptionPurchase = 124
        PrintOptionProduction = 125
        PrintOptionOpeningStock = 126
        PrintOptionPurchaseOrder = 127

        SalesReturnOption = 128

        PrintOptionWindowsSR = 129
        PrintOptionPOSSR = 130

        DeviceOptionSR = 131

        PrintOptionPurchaseReturn = 132

        PrintOptionReceiptVoucher = 133
        PrintOptionPaymentVoucher = 134
        PrintOptionContraVoucher = 135
        PrintOptionJournalVoucher = 136
        OpeningStockEntry = 137


        AccOpeningBalance = 138
    End Enum


    ''' <summary>
    ''' Stored option answers as IDs. False and True are 0 and 1, while the named choices start at
    ''' 57. The values 70, 71 and 82 to 95 are not used.
    ''' </summary>
    Public Enum OptionResult

        'DateFormat

        'PrintOtion
        [False] = 0
        [True] = 1

        Yes = 57 'Optional
        No = 58 'Optional
        Ask = 59 'Print Option
        POS = 60
        Windows = 61

        Product = 62
        Customer = 63

        Max = 64 'Optional 
        Min = 65
        Both = 66

        Standard = 67
        Higher = 68
        Lower = 69

        'Mind The Gap


        Purchase = 72
        Production = 73
        StockTransfer = 74

        ComputerStock = 75

        SalesReturn = 76

        None = 77

        Department = 78
        Group = 79
        SubGroup = 80
        Brand = 81

        Warn = 96
        [Stop] = 97

        ScanPOS = 98
        TableMode = 99
        QuickMode = 100
        HomeDelivery = 101

        Summary = 102
        Detail = 103

        Sale = 104

        Column = 105

        FRCode = 106
        UPCEAN = 107
        UserDefinedCode = 108

        Horizontal = 109
        Vertical = 110
        Alphabetically = 111
        BinLocation = 112


        Zero = 113
        One = 114
        Two = 115
        Three = 116

        Normal = 117
        Blink = 118
        Reverse = 119
        Blink_Reverse = 120

        Location = 121
        [Option] = 122
    End Enum

    Public Enum MonthNameNumber
        dtMonthName
        dtMonthNumber
    End Enum

    Public Enum DateTimeType
        dtCurrentDate
        dtReportDate
        dtFYRange
        dtReportRange
        dtRestaurantRange
        dtTransferRange
        dtExportRange
    End Enum

    Public GLOBAL_iMsgBoxResult As Integer

#Region "Message Related"

    ''' <summary>
    ''' Buttons a message box can return, numbered 0 to 10 starting at fusOK.
    ''' </summary>
    Public Enum fusMessageBoxResult As Integer
        fusOK = 0
        fusYes
        fusNo
        fusAbort
        fusRetry
        fusIgnore
        fusShutdown
        fusExit
        fusCancel
        fusConfigure
        fusLocate
    End Enum

    ''' <summary>
    ''' Button sets, numbered 0 to 6 starting at fusOKOnly.
    ''' </summary>
    Public Enum MessageBoxType As Integer
        fusOKOnly = 0
        fusYesNo
        fusAbortRetryIgnore
        fusShutdownExitCancel
        fusConfigureLocate
        fusOKCancel
        fusExitOnly
    End Enum


    ''' <summary>
    ''' The letter after &amp; becomes the underlined access key in Windows Forms. That is why
    ''' E&amp;xit and C&amp;onfigure use a letter other than their first.
    ''' </summary>
    Public Const msg_strOK = "&OK"
    Public Const msg_strYes = "&Yes"
    Public Const msg_strNo = "&No"
    Public Const msg_strAbort = "&Abort"
    Public Const msg_strRetry = "&Retry"
    Public Const msg_strIgnore = "&Ignore"
    Public Const msg_strShutdown = "&Shutdown"
    Public Const msg_strExit = "E&xit"
    Public Const msg_strCancel = "&Cancel"
    Public Const msg_strConfigure = "C&onfigure"
    Public Const msg_strLocate = "&Locate"


#End Region

    ''' <summary>
    ''' Purchase, Sale_Return and None have the values 72, 76 and 77, the same as
    ''' OptionResult.Purchase, OptionResult.SalesReturn and OptionResult.None.
    ''' </summary>
    Public Enum DefaultScreen As Integer

        Sale = 51
        Sale_Return = 76
        Purchase = 72
        Purchase_Return = 123
        Sale_Restaurant = 124
        None = 77
    End Enum

    Public GLOBAL_strWeekFromDate As String
    Public GLOBAL_strWeekToDate As String

    ''' <summary>
    ''' SelectLocation reads row 0 of this two-dimensional list, taking values at fixed offsets back
    ''' from its last column index.
    ''' </summary>
    Public GLOBAL_arrList(,) As String

    Public GLOBAL_frmForm As Form
    Public GLOBAL_ctlControl, GLOBAL_ctlControl2, GLOBAL_ctlControl3, GLOBAL_ctlControl4, GLOBAL_ctlControl5, GLOBAL_ctlControl6 As Control
    Public GLOBAL_arrColWidth() As Integer
    Public isSaveClick As Boolean
    Public MainPos As Integer 'Cursor Position in sTable of Help File

#Region "Control Related"
    ''' <summary>
    ''' Cell type codes for grid columns. GetDataTypeID maps 0 to 3 digits after the decimal point
    ''' onto codes 4 to 7 here.
    ''' </summary>
    Public Const iCellType_String As Integer = 1
    Public Const iCellType_Date As Integer = 2
    Public Const iCellType_DateAndTime As Integer = 3
    Public Const iCellType_Number As Integer = 4
    Public Const iCellType_NumberWithOneDecimal As Integer = 5
    Public Const iCellType_NumberWithTwoDecimal As Integer = 6
    Public Const iCellType_NumberWithThreeDecimal As Integer = 7
    Public Const iCellType_FileSelection As Integer = 8
    Public Const iCellType_FolderSelection As Integer = 9
    Public Const iCellType_NumberWithFourDecimal As Integer = 10
    Public Const iCellType_PictureSelection As Integer = 11
    Public Const iCellType_Time As Integer = 12
    Public Const iCellType_Password As Integer = 13
    Public Const iCellType_Boolean As Integer = 14
    Public Const iCellType_Qty As Integer = 15
    Public Const iCellType_Rate As Integer = 16
    Public Const iCellType_Amount As Integer = 17
    Public Const iCellType_String36Only As Integer = 18

#End Region

    Public arrList1(), arrList2() As String
    Public GLOBAL_fntFontName As Font

#Region "Self Window / Main Window Movement Related"

    Public GLOBAL_flgHandled As Boolean = True

#End Region

#Region "Restaurant Related"

    ''' <summary>
    ''' VB array bounds are inclusive, so this holds 141 rows by 6 columns, indexes 0 to 140 and 0
    ''' to 5.
    ''' </summary>
    Public GlobalMenuArray(140, 5) As String 'RestaurantMenuGrid
    Public GlobalMenuName As String = ""
    Public GlobalMenuID As Integer = 0
    ''Variables for Bar Counter
    Public KotNo As String = 0


    Public TotalAmountWithTax As Double = 0
    Public TotalTaxAmount As Double = 0
    Public TotalDiscountAmount As Double = 0

    Public countIdx As Integer = 1
    ''' <summary>
    ''' 501 slots, indexes 0 to 500.
    ''' </summary>
    Public ArrTableName(500) As String
    Public DisplayOut As Boolean = False

    Public isClick As Boolean = False

    ''' <summary>
    ''' Each of these arrays is 11 by 6, indexes 0 to 10 and 0 to 5.
    ''' </summary>
    Public ArrGroup(10, 5) As String
    Public ArrProduct(10, 5) As String
    Public ArrModifierProduct(10, 5) As String
    Public ArrProductDuplicate(10, 5) As String
    Public ArrGroupDuplicate(10, 5) As String
    Public ArrModifier(10, 5) As String
    Public ArrModifierDuplicate(10, 5) As String
    Public ExitType As Boolean = False


#End Region

    ''' <summary>
    ''' Numbered from 1 (PurchasePreview) to 15 (AccJournalPreview).
    ''' </summary>
    Public Enum Preview
        PurchasePreview = 1
        PurchaseBarcode
        OpenigStockPreview
        OpenigStockBarcode
        ProductionPreview
        ProductionBarcode
        PurchaseOrderPreview
        PurchaseOrderBarcode
        PurchaseReturnPreview
        SalePreview
        SaleReturnPreview
        AccReceiptPreview
        AccPaymentPreview
        AccContraPreview
        AccJournalPreview
    End Enum

    Public GLOBAL_strDemoString As String

    '///Fusion Product
    Public GLOBAL_flgDemo As Boolean

#Region "Fusion Product Option And Module Related"

    Public Const Const_FusionService As String = "1111111111-11111-11111-11111111111111111111"
    Public Const Const_FusionRestaurant As String = "2222222222-22222-22222-22222222222222222222"
    Public Const Const_FusionLiquor As String = "3333333333-33333-33333-33333333333333333333"
    Public Const Const_FusionMultiLocation As String = "4444444444-44444-44444-44444444444444444444"

    Public Const Const_FDLW As String = "FFFFFFFFFF-DDDDD-LLLLL-WWWWWWWWWWWWWWWWWWWW"

    Public GLOBAL_lngFusProductWeight As Long
    Public GLOBAL_lngFusModuleLogicNumber As Long

    'Fusion Product Module
    Public Const GLOBAL_iFusionAccounts As Integer = 1
    ''' <summary>
    ''' The module flags are distinct powers of two, so they can be combined with Or and tested with
    ''' And.
    ''' </summary>
    Public Const GLOBAL_iFusionInventory As Integer = 2
    Public Const GLOBAL_iFusionMIS As Integer = 4
    Public Const GLOBAL_iFusionService As Integer = 8
    Public Const GLOBAL_iFusionReplacement As Integer = 16
    Public Const GLOBAL_iFusionMarketing As Integer = 32
    Public Const GLOBAL_iFusionRestaurant As Integer = 64
    Public Const GLOBAL_iFusionAdvanceInventory As Integer = 128
    Public Const GLOBAL_iFusionCRM As Integer = 256
    Public Const GLOBAL_iFusionLiquor As Integer = 512
    Public Const GLOBAL_iFusionMultiLocation As Integer = 1024
    ''' <summary>
    ''' 391 is the sum of Accounts 1, Inventory 2, MIS 4, AdvanceInventory 128 and CRM 256.
    ''' </summary>
    Public Const GLOBAL_iFusionRetail As Integer = 391


#End Region

    Public Enum ListType As Integer
        ListType_Supplier = 1
        ListType_ProductPurchase = 2
        ListType_ProductSale = 3
        ListType_AccountMaster = 4
        ListType_CustomerList = 5
    End Enum

    ''' <summary>
    ''' Program-wide settings store keyed by HTKey members. It is read as GLOBAL_HashTable(HTKey.X)
    ''' and written through HashTableAddOrUpdate. A boxed enum never equals a boxed Integer with the
    ''' same value, so keys must be passed as HTKey members, not as plain numbers.
    ''' </summary>
    Public GLOBAL_HashTable As New Hashtable
    ''' <summary>
    ''' Written through RestHashTableAddOrUpdate. The same key-type rule applies as for
    ''' GLOBAL_HashTable.
    ''' </summary>
    Public REST_HashTable As New Hashtable

    ''' <summary>
    ''' 54 slots, indexes 0 to 53.
    ''' </summary>
    Public GLOBAL_arWeek(53) As String

#Region "FlexGrid Related"

    '/// FlexModification
    ''Flex Grid Related Declaration
    Public Enum FlexGridCellAlignStyle
        StyleLeft = 0
        StyleCenter = 1
        StyleRight = 2
    End Enum

    Public Enum FillDirection
        FillAtRight = 0
        FillAtLeft = 1
        FillAtCentre = 2
    End Enum

#End Region


#Region "Form Related"

    Public Enum FormType
        frmMasterForm = 0
        frmTransactionForm = 1
        frmReportForm = 2
        frmSystemForm = 3
        frmFeatureForm = 4
        frmMenuForm = 5
        frmTransactionFormPOS = 6
    End Enum

#End Region

    Public Enum KeyboardType As Integer
        Table = 0
        Tag = 1
        Command = 2
    End Enum

    Public rs_Location As New DataSet
    Public Enum XMLType As Integer
        Purchase = 0
        PurchaseReturn = 1
    End Enum

#Region "Index Array Related"

    Public Enum TransactionEntry As Integer
        Purchase = 1
        PurchaseReturn
        Sale
        SaleReturn
        OpeningStock
    End Enum

    Public Enum PurchaseReference
        Supplier = 1
        SupplierReference
        SupplierDate
        DueDate
        Margin
        OrderNumber
    End Enum

    ''' <summary>
    ''' Starts at 0, unlike PurchaseReference and SaleReference which start at 1, so these values
    ''' line up with zero-based positions.
    ''' </summary>
    Public Enum PurchaseItem
        OrderQty = 0
        RecdQty
        FreeQty
        PurchaseRate
        MinusPercent
        PlusPercent
        PurchaseCost
        PurchaseAmt
        MRP
        MarkUp
        Margin
        Discount
        SalePrice
        List1
        List2
        List3
        Field1
        Field2
        Field3
        ChildID
        LocationCode
    End Enum

    Public Enum SaleReference
        OrderNumber = 1
        CustomerName
        Company
        Address1
        Address2
        Address3
        City
        State
        Country
        Zipcode
        BillReference
        NoOfPerson
    End Enum

    ''' <summary>
    ''' Starts at 3: SubTotal 3, OtherCharges 4, OtherDiscount 5, RoundOff 6, Total 7.
    ''' </summary>
    Public Enum SaleOtherCharges
        SubTotal = 3
        OtherCharges
        OtherDiscount
        RoundOff
        Total
    End Enum

    ''' <summary>
    ''' Values run 0 to 11. ModifierItem uses the same first six positions.
    ''' </summary>
    Public Enum MenuItem
        SlNo
        Product
        SubGroup
        Brand
        Rate
        KOTPrinter

        Question1
        Question2

        Modifier ''''- RestaurantMods

        AskPrice
        AskQty
        MaxQty
    End Enum

    Public Enum ModifierItem
        SlNo
        Product
        SubGroup
        Brand
        Rate
        KOTPrinter
    End Enum

    Public Enum PriceList
        SlNo
        Product
        SubGroup
        Brand
        Rate
        DiscPercent
        DiscAmount
        MarkUP
        Margin
        Tax
    End Enum

    Public Enum ProductRecipe
        SlNo
        Product
        Qty
        Unit
        Cost
        Amount
    End Enum

    Public Enum Tax
        SlNo
        Account
        Tax
    End Enum

    Public Enum MOP
        SLNO
        Name
        Picture
        Value
    End Enum

#End Region

    ''' <summary>
    ''' Starts at 4 and counts up by one, so PurchaseReference is 5 and MOPEntry is 19.
    ''' </summary>
    Public Enum EntryModule As Integer
        DeviceEntry = 4

        PurchaseReference
        PurchaseItem
        PurchaseOtherCharges

        BillReference
        SaleReference

        SaleOtherCharges

        PurchaseReturnReference

        OpeningBalance

        MenuSetup

        ModifierSetup
        PriceList

        ProductRecipe

        SaleReturnReference

        TaxMaster

        MOPEntry
    End Enum

    
#Region "Voucher Reference & Book Begin Related"

    Public Const GLOBAL_iRow1 As Integer = 0
    Public Const GLOBAL_iRow2 As Integer = 1
    Public Const GLOBAL_iRow3 As Integer = 2
    Public Const GLOBAL_iRow4 As Integer = 3
    Public Const GLOBAL_iCol1 As Integer = 0
    Public Const GLOBAL_iCol2 As Integer = 1
    Public Const GLOBAL_iCol3 As Integer = 2

#End Region


    ''' <summary>
    ''' SubTotal 1 to Total 5, then Ledger 7 and Narration 8, with 6 unused. OtherDiscount comes
    ''' before OtherCharges here but after it in SaleOtherCharges, so the two enums do not map onto
    ''' each other by offset.
    ''' </summary>
    Public Enum OtherCharges
        SubTotal = 1
        OtherDiscount
        OtherCharges
        RoundOff
        Total
        'Coupon 'Mind The Gap
        Ledger = 7
        Narration
    End Enum

#Region "Form Style Related"

    Public Enum FadeFormType As Integer
        TypeNormal = 0
        TypeFullScreen = 1
    End Enum

#End Region

#Region "Split Button Related"

    ''' <summary>
    ''' None is -1, so Contra starts at 0 and the rest count up from there.
    ''' </summary>
    Public Enum MLExportImportDataType As Integer

        None = -1
        Contra = 0
        CreditNote
        DebitNote
        Journal
        Payment
        Receipt

        PhysicalStock
        ProductionConsumption
        Purchase
        PurchaseReturn
        Sale
        SaleReturn
        StockTransfer
        OpeningStock
        SaleOrder
        PurchaseOrder

        InventoryMaster
        AccountMaster
        CustomerMaster
        AccountOpening

        SaleRestaurant

    End Enum

#End Region

#Region "GridConfiguration.ini"

    ''' <summary>
    ''' Keys of GLOBAL_HashTable. Values count up from 1 with no gaps through WindowsPrintOption at
    ''' 101. SelectCustomerOnStart is fixed at 103, leaving 102 unused, and the members after it
    ''' continue from 104. Inserting two or more members above SelectCustomerOnStart would push an
    ''' implicit value to 103 and collide with it.
    ''' </summary>
    Public Enum HTKey As Integer

        DateUserDisplay = 1
        DateResult
        DateUserInput
        DateCurrent
        DateBookBegin
        FinancialYear

        DateFrom
        DateTo
        DateRptFrom
        DateRptTo

        DateRFrom
        DateRTo
        TimeRFrom
        TimeRTo
        DateExpFrom
        DateExpTo

        TimeUserInput

        ListSelect
        ListFrom
        ListWhere
        ListOrderBy

        CompanyName
        UserName
        UserID

        ComputerName
        ComputerID
        SessionID

        LastVoucher
        LastSerial
        LastDate

        MLCurrentLocation
        MLDefaultLocation
        MLLocationCode
        WarehouseID
        DBVersion

        LedCash
        LedDueFromCustomer
        LedSale
        LedPurchase
        LedPrepaidCard
        LedSaleReturn
        LedPurchaseReturn
        LedDiscountRecd
        LedComplimentarySale
        LedCreditCardReceivable
        LedDiscountAllowed
        LedCreditNoteIssue
        LedOpeningStock
        AppName

        DateDefaultCentury

        MLModifyLocation
        ConnectionString
        LastTransactionDate
        DatabaseName
        ServerName

        MLCurrentLocationName
        IMUserId
        IMUserPass
        LinkEmailid
        LinkEmailPass
        LinkIncomingServer

        LinkIncomingPort
        LinkOutgoingServer
        linkOutgoingPort
        LinkAuthentication

        MethodOfLink
        ServerLocation
        FTPUser
        FTPPass
        FTPHost
        FTPPort
        FTPAuthentication
        ExportPath
        ImportPath
        LinkUseSSL
        IsServer

        SystemName

        MLIsLinkActive

        GlobalOption
        DigitAfterDecimalRateAndAmount
        DigitAfterDecimalQty
        DigitAfterDecimalPercent
        AllowNegativeStock

        ReceiptVoucherOption
        ContraVoucherOption
        JournalVoucherOption
        PaymentVoucherOption

        PhysicalStockVoucher
        ProductionConsumptionVoucherOption
        PurchaseVoucherOption
        PurchaseReturnVoucherOption
        SaleVoucherOption
        SaleReturnVoucherOption
        StockTransferVoucherOption
        OpeningStockVoucherOption
        SaleOrderVoucherOption
        PurchaseOrderVoucherOption

        AllowNumericProductID

        AllowModificationAtOtherLocation

        POSPrintOption
        WindowsPrintOption

        'Mind The Gap
        SelectCustomerOnStart = 103

        VoucherOption

        UserFullName

        HoldTransactionName

        ServerDate
        DefaultScreen


        LoginMode
        StationID

        MLGUID
        FTPDirectory

        RemoteSevicePath
        LocalServicePath
        RecvBatchSize

        LinkURL
        APIURL
        APIPort
    End Enum

    ''' <summary>
    ''' IP to Offline are 52 to 55. None is 77, the same value as OptionResult.None, and
    ''' LinkWithoutIP is 747.
    ''' </summary>
    Public Enum MethodOfLink As Integer
        IP = 52
        FTP = 53
        EMAIL = 54
        Offline = 55
        None = 77
        LinkWithoutIP = 747
    End Enum

    Public Enum MList As Integer
        Substitute_Product = 1
        ModeOfPayment = 2
        Account = 3
        Group = 4
        Location = 5
        MenuLocation = 6
        PriceListLocation = 6
        PreviewFile = 7
        BarcodeFile = 8
        ForcedQuestion = 9
        ModeOfPaymentSR = 10
    End Enum

    Public Enum RestKey
        LayoutId = 1
        LayoutName = 2
        MenuId = 3
        MenuName = 4
        ServerDate = 5
        ServerTime = 6
        ModifierId = 7
        ModifierName = 8
        TableId = 9
        TableName = 10
        VoucherId = 11
        NumberSystem = 12
        SelectCustomerAtPOS = 13
        NoOfPerson = 14
        PrintKOT = 15
        PrintCoupon = 16
        SalePriceRO = 17
        RoundingLimit = 18
        MOP = 19
        ServerDateTime = 20
        SalesOperationType = 21
        MemoNo = 22
        isdisplay = 23
        KOTGroupOn = 24
        TenderXML = 25
        TableTag = 26
        voucheridprefix = 27
        TipAccountId = 28
        SaleAccountId = 29
    End Enum

#End Region

#Region "Query Related Enum"

    Public Enum AlterType As Integer
        AddQty
        LessQty
        RateChange
        SalesPerson
        Complimentary
        Exchange
        DeliveryDetail
        ProductInfo
        HoldTransaction
        RetrieveTransaction
        ManualDiscount
    End Enum

    Public Enum TypeOfSale As Integer
        NormalSale = 0
        ComplimentarySale
        ManualSale
        ExchangeSale
        RestMenuItem
        RestModifierItem
    End Enum

    ''' <summary>
    ''' Advance is 44, so AgainstRef, NewRef and OnAccount are 45, 46 and 47.
    ''' </summary>
    Public Enum RefType As Integer
        Advance = 44
        AgainstRef
        NewRef
        OnAccount
    End Enum

    Public Enum BillRef As Integer
        Type
        Name
        Amount
        DrCr
    End Enum

#End Region

#Region "Ledger Account Id Related Enum"

    Public Enum MopType As Integer
        Cash = 1
        CreditSale
        CreditCard
        Due
        CRMPointRedeem
        SalesOrderAdjust
        CreditNoteIssued
        Prepaid
        CreditNoteAdjusted

    End Enum
#End Region

    Public Enum PageUpDown As Integer
        PageUp
        PageDown
    End Enum

#Region "Demo Specific"
#End Region

    ''' <summary>
    ''' ReturnNextNumber picks from these a zero string of 2 to 6 characters when the table holds no
    ''' value. FiveDigit is its default.
    ''' </summary>
    Public Enum NextNumber As Integer
        TwoDigit
        ThreeDigit
        FourDigit
        FiveDigit
        SixDigit
    End Enum

    Public sServerName As String
    Public sDatabaseName As String
    Public sAuthMode As String
    Public sDBUser As String
    Public sDBPass As String
    Public sServicePort As String


#Region "PRINTING SECTION"

    ''' <summary>
    ''' SetFormatOfControl picks its key rule by these members. TypeString and TypeNumber have no
    ''' case there, so for them every key is allowed apart from the five codes refused up front.
    ''' </summary>
    Public Enum iDataType
        TypeOnlyAlphabet
        TypeAlphabetWithNumber
        TypeAlphabetWithNumberAndSpecialCharacter
        TypeNumberWithoutDecimal
        TypeNumberWithOneDecimal
        TypeNumberWithTwoDecimal
        TypeNumberWithThreeDecimal
        TypeDate
        TypeString
        TypeNumber

    End Enum

    Public Enum TextAlign As Integer
        Left = 0
        Right
        Center
    End Enum


#End Region
    ''' <summary>
    ''' Tests whether a SQL Server instance can be reached by opening and closing a connection to
    ''' its master database. It returns True only if Open succeeds; any exception is swallowed and
    ''' the result stays False. The wait cursor is reset after the Try, so it is restored whether or
    ''' not the connection works.
    ''' </summary>
    Private Function CheckServerName(ByVal sServer As String) As Boolean

        CheckServerName = False
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim sConnString As String = "data source=" & sServer & ";initial catalog=Master;persist security info=False;user id=sa;password=;"

        Try
            Dim sqlConnection1 As New SqlClient.SqlConnection(sConnString)
            sqlConnection1.Open()
            sqlConnection1.Close()
            CheckServerName = True
        Catch ex As Exception

        End Try

        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Function
    ''' <summary>
    ''' Same probe as CheckServerName, but against the named catalog. On failure it also clears
    ''' sDatabase through the ByRef parameter, so the caller's variable is emptied when the database
    ''' cannot be opened.
    ''' </summary>
    Private Function CheckDatabaseName(ByVal sServer As String, ByRef sDatabase As String) As Boolean
        CheckDatabaseName = False


        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim sConnString As String = "data source=" & sServer & ";initial catalog=" & sDatabase & ";persist security info=False;user id=sa;password=;"

        Try
            Dim sqlConnection1 As New SqlClient.SqlConnection(sConnString)
            sqlConnection1.Open()
            sqlConnection1.Close()
            CheckDatabaseName = True
        Catch ex As Exception
            sDatabase = ""
        End Try

        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Function

    ''' <summary>
    ''' GetAttributes returns the file's flags, and And with the requested flag is nonzero only when
    ''' that flag is set. For example, ReadOnly plus Archive (33) And ReadOnly (1) gives 1, which
    ''' converts to True. When several flags are passed, the result is True if any one of them is
    ''' set. A missing path raises from GetAttributes, and that exception is not caught here.
    ''' </summary>
    Public Function CheckFileAttribute(ByVal filename As String, ByVal attribute As System.IO.FileAttributes, Optional ByVal bIsFile As Boolean = True) As Boolean

        If System.IO.File.GetAttributes(filename) And attribute Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the directory's current ACL, adds an allow or deny rule for Account with the given
    ''' rights, and writes the whole ACL back. The change only takes effect at SetAccessControl, so
    ''' this read, modify, write order is required. FileName must be a directory path.
    ''' </summary>
    Public Sub AddDirectorySecurity(ByVal FileName As String, ByVal Account As String, ByVal Rights As System.Security.AccessControl.FileSystemRights, ByVal ControlType As System.Security.AccessControl.AccessControlType)
        Dim dInfo As New System.IO.DirectoryInfo(FileName)
        Dim dSecurity As System.Security.AccessControl.DirectorySecurity = dInfo.GetAccessControl()
        dSecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(Account, Rights, ControlType))
        dInfo.SetAccessControl(dSecurity)
    End Sub

    ''' <summary>
    ''' RemoveAccessRule takes the given rights out of rules that match Account and ControlType, and
    ''' the ACL is then written back in the same way.
    ''' </summary>
    Public Sub RemoveDirectorySecurity(ByVal FileName As String, ByVal Account As String, ByVal Rights As System.Security.AccessControl.FileSystemRights, ByVal ControlType As System.Security.AccessControl.AccessControlType)
        Dim dInfo As New System.IO.DirectoryInfo(FileName)
        Dim dSecurity As System.Security.AccessControl.DirectorySecurity = dInfo.GetAccessControl()
        dSecurity.RemoveAccessRule(New System.Security.AccessControl.FileSystemAccessRule(Account, Rights, ControlType))
        dInfo.SetAccessControl(dSecurity)
    End Sub

#Region "Autonumber Related"

    ''' <summary>
    ''' Returns one more than the highest value in the field, so a highest value of 41 gives 42. MAX
    ''' over no rows still returns one row holding NULL, which Val turns into 0, so an empty table
    ''' gives 1. With flgIncludeTempIDCheck, only rows whose TempID is -1 are considered.
    ''' </summary>
    Public Function AutoNumber(ByVal strTableName As String, ByVal strFieldName As String, Optional ByVal flgIncludeTempIDCheck As Boolean = False) As Integer

        Dim strQuery As String = ""
        Dim rsTemp As New DataSet

        strQuery = "SELECT MAX(" & strFieldName & ") AS LastNumber FROM " & strTableName
        If flgIncludeTempIDCheck Then
            strQuery &= " WHERE TempID = -1"
        End If

        ' Passes the shared module-level parameter list as it stands; nothing is added to it here.
        rsTemp = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, False, strQuery, list)

        ' The Else branch only runs if the data layer returns no row at all, because a MAX query
        ' without GROUP BY always returns one row.
        If rsTemp.Tables(0).Rows.Count > 0 Then
            AutoNumber = Val(rsTemp.Tables(0).Rows(0)("LastNumber").ToString()) + 1
        Else
            AutoNumber = 1
        End If
    End Function

#End Region

#Region "FUNCTION SPECIFIC SECTION"

    ''' <summary>
    ''' Given the 1-based position returned by InStr, returns how many characters follow it. For
    ''' "12.345" and position 3 it returns 3.
    ''' </summary>
    Private Function LengthAfterPosition(ByVal strString As String, ByVal iPosition As Integer) As Integer
        Return Len(strString) - iPosition
    End Function

    ''' <summary>
    ''' Key filter for typed input. It returns True to refuse the key and False to let it through,
    ''' as the "key is allowed" branches show. Backspace is accepted before anything else, the five
    ''' listed codes are refused for every type, and the rest depends on DataType. Types with no
    ''' case below fall out of the Select and return False, accepting the key. strString is the
    ''' control's current text and is used only by the decimal cases.
    ''' </summary>
    Public Function SetFormatOfControl(ByVal iKey As Integer, ByVal DataType As iDataType, Optional ByVal strString As String = "", Optional ByVal flgShift As Boolean = False) As Boolean

        ' Backspace is let through for every type, so existing text can always be deleted.
        If iKey = Keys.Back Then
            Return False
        End If

        ' Checked before the type switch, so these five codes are refused even for types that
        ' would otherwise accept them.
        If iKey = 39 Or iKey = 126 Or iKey = 34 Or iKey = 35 Or iKey = 33 Then
            Return True
        End If

        Select Case DataType
            Case iDataType.TypeOnlyAlphabet

                'Either alphabetic or Number will be allowed. Otherwise, it will return
                'error

                'see if key is alphabets or a number
                If iKey >= Keys.A And iKey <= Keys.Z Or iKey = Keys.Space Then 'RestaurantMod-V14.0 'Changed Value '&
                    'ok, key is allowed
                    Return False
                Else
                    'Either control key, end/home, or pageup/down would be allowed
                    Return True
                End If

            ' In VB, And binds tighter than Or. The condition therefore reads: A to Z, or top-row
            ' digits only when Shift is not held, or keypad digits, or code 95. Shift plus a
            ' top-row digit is refused.
            Case iDataType.TypeAlphabetWithNumber
                'Either alphabetic or Number will be allowed. Otherwise, an error be raised

                'either alphabetic, number or special characters would be allowed
                'allow alphabetic, number or special characters
                'Special characters would be ` ~ @ # $ % ^ & * ) _ + = [ ] ; ,            

                'see if key is alphabets, number or special characters
                If iKey >= Keys.A And iKey <= Keys.Z Or (iKey >= Keys.D0 And iKey <= Keys.D9) And Not flgShift Or (iKey >= Keys.NumPad0 And iKey <= Keys.NumPad9) Or iKey = 95 Then
                    'ok, key is allowed
                    Return False
                Else
                    'Either control key, end/home, or pageup/down would be allowed
                    Return True
                End If

            ' With Shift held, only the tilde key and the 1 key are refused; any other key falls
            ' out of the Select and returns False, which accepts it. Without Shift, the long list
            ' below is accepted and everything else is refused.
            Case iDataType.TypeAlphabetWithNumberAndSpecialCharacter
                'Either alphabetic or Number will be allowed. Otherwise, an error be raised

                'either alphabetic, number or special characters would be allowed
                'allow alphabetic, number or special characters
                'Special characters would be ` ~ @ # $ % ^ & * ) (_ + = [ ] ; ,

                'see if key is alphabets, number or special characters
                If flgShift Then
                    If iKey = Keys.Oemtilde Or iKey = Keys.D1 Then
                        Return True
                    End If
                Else
                    If iKey >= Keys.A And iKey <= Keys.Z Or (iKey >= Keys.D0 And iKey <= Keys.D9) Or (iKey >= Keys.NumPad0 And iKey <= Keys.NumPad9) Or iKey = Keys.Decimal Or iKey = Keys.Space Or iKey = Keys.OemPeriod Or iKey = 95 Or iKey = Keys.Oemplus Or iKey = Keys.OemMinus Or iKey = Keys.Oemcomma Or iKey = Keys.Oemtilde Or iKey = Keys.OemPipe Or iKey = Keys.OemQuotes Or iKey = Keys.OemQuestion Or iKey = Keys.Multiply Or iKey = Keys.Add Or iKey = Keys.Subtract Or iKey = Keys.Divide Or iKey = Keys.OemOpenBrackets Or iKey = Keys.OemCloseBrackets Or iKey = Keys.OemSemicolon Then 'RestaurantMod-V14.0 'Changed Value
                        'ok, key is allowed
                        Return False
                    Else
                        'Either control key, end/home, or pageup/down would be allowed
                        Return True
                    End If
                End If

            ' CheckingForDecimal first refuses a second point, or a digit once one digit already
            ' follows the point. Otherwise digits, points and Backspace are accepted. With text
            ' "4.5" a further 6 is refused; with "45" a 6 is accepted.
            Case iDataType.TypeNumberWithOneDecimal
                'Only number with one decimal point within following length will be allowed.

                'see if key is already a number with one decimal place
                If CheckingForDecimal(strString, iKey, 1) Then
                    Return True
                Else
                    'see if key is numeric
                    If (((iKey >= Keys.D0 And iKey <= Keys.D9) Or iKey = Keys.Decimal Or iKey = 46 Or (iKey >= Keys.NumPad0 And iKey <= Keys.NumPad9) Or iKey = Keys.Back Or iKey = Keys.OemPeriod)) Then
                        'key is numeric, but we know at this point it's also ONE decimal
                        Return False
                    Else
                        'Either control key, end/home, or pageup/down would be allowed
                        Return True
                    End If
                End If

            ' Same as the one-decimal case with a limit of two. For "12.34" a further digit is
            ' refused because two characters already follow the point.
            Case iDataType.TypeNumberWithTwoDecimal
                'Only number with two decimal point within following length will be allowed.

                'see if key is already a number with two decimal place
                If CheckingForDecimal(strString, iKey, 2) Then
                    Return True
                Else
                    'see if key is numeric
                    If (((iKey >= Keys.D0 And iKey <= Keys.D9) Or iKey = Keys.Decimal Or iKey = 46 Or (iKey >= Keys.NumPad0 And iKey <= Keys.NumPad9) Or iKey = Keys.Back Or iKey = Keys.OemPeriod)) Then
                        'key is numeric, but we know at this point it's also ONE decimal
                        Return False
                    Else
                        'Either control key, end/home, or pageup/down would be allowed
                        Return True
                    End If
                End If

            ' Limit of three digits after the point: with "7.125" a further digit is refused.
            Case iDataType.TypeNumberWithThreeDecimal
                'Only number with three decimal point within following length will be allowed.

                'see if key is already a number with two decimal place
                If CheckingForDecimal(strString, iKey, 3) Then
                    Return True
                Else
                    If (iKey = Keys.Decimal Or iKey = Keys.OemPeriod) And (InStr(strString, ".") > 0) Then
                        Return True
                    Else
                        'see if key is numeric
                        If (((iKey >= Keys.D0 And iKey <= Keys.D9) Or iKey = Keys.Decimal Or iKey = 46 Or (iKey >= Keys.NumPad0 And iKey <= Keys.NumPad9) Or iKey = Keys.Back Or iKey = Keys.OemPeriod)) Then
                            'key is numeric, but we know at this point it's also ONE decimal
                            Return False
                        Else
                            'Either control key, end/home, or pageup/down would be allowed
                            Return True
                        End If
                    End If
                End If

            ' Only digits and Backspace are accepted, so a decimal point is refused.
            Case iDataType.TypeNumberWithoutDecimal
                'Only number with no decimal points within following length will be allowed.

                'see if key is numeric
                If (iKey >= Keys.D0 And iKey <= Keys.D9) Or (iKey >= Keys.NumPad0 And iKey <= Keys.NumPad9) Or iKey = Keys.Back Then
                    'key is numeric, but we know at this point it's also ONE decimal
                    Return False
                Else
                    'Either control key, end/home, or pageup/down would be allowed
                    Return True
                End If

            ' Digits are accepted, along with the minus, point, slash and keypad operator keys
            ' named in the condition, so date parts can be typed with a separator between them.
            Case iDataType.TypeDate
                'key must be either number or date 'slash' character

                'see if key is numeric
                If ((iKey >= Keys.D0 And iKey <= Keys.D9) Or (iKey >= Keys.NumPad0 And iKey <= Keys.NumPad9) Or iKey = Keys.Back) Or iKey = Keys.OemMinus Or iKey = 47 Or iKey = Keys.Decimal Or iKey = 46 Or iKey = Keys.OemPeriod Or iKey = Keys.Subtract Or iKey = Keys.Divide Or iKey = Keys.OemQuestion Or iKey = Keys.OemMinus Then 'RestaurantMod-V14.0 'Changed Value
                    'ok, key is allowed
                    Return False
                Else
                    'Either control key, end/home, or pageup/down would be allowed
                    Return True
                End If

        End Select

    End Function

    ''' <summary>
    ''' Returns True when the key must be refused. That happens when the key is a decimal point and
    ''' strString already holds one, or when the key is a digit and the characters after the first
    ''' point already number iDigitAfterDecimal. Every other case reaches End Function and returns
    ''' False. InStr is 1-based, so Substring at that position starts just after the point: for
    ''' "3.14" InStr gives 2 and the substring is "14".
    ''' </summary>
    Private Function CheckingForDecimal(ByVal strString As String, ByVal iKey As Integer, ByVal iDigitAfterDecimal As Integer) As Boolean

        Dim iStartingPosition As Integer = 0

        iStartingPosition = InStr(strString, ".")

        If (iKey = Keys.Decimal Or iKey = Keys.OemPeriod) And (iStartingPosition > 0) Then
            Return True
        Else
            If (iStartingPosition > 0) AndAlso ((iKey >= Keys.D0 And iKey <= Keys.D9) Or (iKey >= Keys.NumPad0 And iKey <= Keys.NumPad9)) Then 'EForm Modification
                If Len(strString.Substring(iStartingPosition, LengthAfterPosition(strString, iStartingPosition))) = iDigitAfterDecimal Then
                    'if the control is already 
                    Return True
                End If
            End If
        End If
    End Function

    Public Function CStrNull(ByVal InString As Double) As Double

        CStrNull = IIf(String.IsNullOrEmpty(InString), 0, InString)
    End Function

    Public Function CStrNull(ByVal InString As String) As String

        CStrNull = IIf(String.IsNullOrEmpty(InString), "", InString)

    End Function

    ''' <summary>
    ''' Reads the highest value in the field as text and hands it, with iBaseNumber, to
    ''' clsXmlUtility.ReturnNewNumber, which produces the returned number. When the column holds no
    ''' non-NULL value, the seed is a run of zeros whose length NewNumber chooses: from "00" for
    ''' TwoDigit to "000000" for SixDigit, with "00000" by default. The value is read as a string,
    ''' so non-numeric codes reach ReturnNewNumber unchanged.
    ''' </summary>
    Public Function ReturnNextNumber(ByVal strTableName As String, ByVal strFieldName As String, Optional ByVal NewNumber As NextNumber = NextNumber.FiveDigit, Optional ByVal iBaseNumber As Integer = 10) As String
        Dim rsTemp As New DataSet
        Dim strQuery As String = ""
        Dim iNumber As Double
        Dim strNextNumber As String = ""
        Dim strZero As String


        strQuery = "SELECT MAX(" & strFieldName & ") AS LastNumber FROM " & strTableName

        ' Uses the ExecuteDataSet overload without a parameter list, unlike AutoNumber.
        rsTemp = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, strQuery)

#Region "IF TABLE HAS ROWS"

        ' MAX without GROUP BY always returns one row, so the empty-value test inside is what
        ' detects an empty table.
        If rsTemp.Tables(0).Rows.Count > 0 Then

            'Check For Any Trouble If String Passed In Number Part Instead Of Numeric
            If Not String.IsNullOrEmpty(rsTemp.Tables(0).Rows(0)("LastNumber").ToString) Then
                'get the last number into iBaseNumber Variable
                strNextNumber = rsTemp.Tables(0).Rows(0)("LastNumber").ToString

            Else 'If table is empty
                Select Case NewNumber
                    Case NextNumber.TwoDigit
                        strNextNumber = "00"

                    Case NextNumber.ThreeDigit
                        strNextNumber = "000"

                    Case NextNumber.FourDigit
                        strNextNumber = "0000"

                    Case NextNumber.FiveDigit
                        strNextNumber = "00000"

                    Case NextNumber.SixDigit
                        strNextNumber = "000000"
                End Select
            End If
        End If

#End Region

        rsTemp.Clear()
        ReturnNextNumber = clsXmlUtility.ReturnNewNumber(strNextNumber, iBaseNumber)

    End Function

#End Region

    ''' <summary>
    ''' Ends the whole process at once, through End, when the current culture's short date pattern
    ''' is anything other than M/d/yyyy. RecordMovement writes dates into SQL as culture-formatted
    ''' text and parses them back with SQL Server style 101 (mm/dd/yyyy), so it depends on this
    ''' month-first pattern.
    ''' </summary>
    Public Sub SetDateSettingsOnProgramStart()

        Dim CurVal As String = System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern
        ' The check is an exact string match, so a pattern such as MM/dd/yyyy, although also
        ' month-first, still ends the program.
        If CurVal <> "M/d/yyyy" Then
            End
        End If

    End Sub

    ''' <summary>
    ''' Writes GLOBAL_strOldDateSettings as the short date pattern of the system default locale
    ''' through SetLocaleInfo. On Error jumps straight to the label, so a failure in either API call
    ''' is ignored.
    ''' </summary>
    Public Sub SetDateSettingsOnProgramEnd()

        On Error GoTo lblerror

        'Get default locale
        GLOBAL_lngLocal = GetSystemDefaultLCID()

        SetLocaleInfo(GLOBAL_lngLocal, LOCALE_SSHORTDATE, GLOBAL_strOldDateSettings)

lblerror:
    End Sub


#Region "RETAIL Product Functions"

    Public Sub CreateFusionRetailDefaultPrinters(Optional ByVal lngStationID As Long = 1)

        Dim strPrinterName, strPortName As String
        strPrinterName = ""
        strPortName = ""

        Dim strDriverName As String = ""
    End Sub

#End Region


#Region "Utility Functions"

  
    Public Sub FontSelection()

    End Sub

    ''' <summary>
    ''' Returns the first column of the first row where strInputField equals strCheckData, or an
    ''' empty string when nothing matches. With flgIsString the value is quoted and each single
    ''' quote doubled, so it's becomes 'it''s'; otherwise the value is appended as written, which
    ''' suits numeric keys. Table and field names go into the text unquoted.
    ''' </summary>
    Public Function ReturnDataFromTable(ByVal strTableName As String, ByVal strReturnFieldName As String, ByVal strInputField As String, ByVal strCheckData As String, Optional ByVal flgIsString As Boolean = True) As String

        Dim rsTemp As New DataSet
        Dim strQuery As String = ""
        Dim strResult As String = ""

        strQuery = ("SELECT " & strReturnFieldName & " FROM " & strTableName & " WHERE " & strInputField & " = ")

        If flgIsString Then
            strQuery = strQuery & "'" & Replace(strCheckData, "'", "''") & "'"
        Else
            strQuery = strQuery & strCheckData
        End If

        rsTemp = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, strQuery)
        If rsTemp.Tables(0).Rows.Count > 0 Then
            strResult = rsTemp.Tables(0).Rows(0)(0).ToString
        End If

        ReturnDataFromTable = strResult

    End Function

    ''' <summary>
    ''' Strips !, ~, ; and double quotes and turns each CRLF into a single space. When
    ''' iConvertProperCase is 0 it then proper-cases the text, so "hello; WORLD" becomes "Hello
    ''' World". Any other value leaves the case alone, because VbStrConv.None performs no
    ''' conversion.
    ''' </summary>
    Public Function ReplaceFixedCharacters(ByVal strUserInput As String, Optional ByVal flgTally As Boolean = False, Optional ByVal iConvertProperCase As Integer = 0) As String

        Dim strRetVal As String = ""

        strRetVal = Replace(strUserInput, "!", "")

        strRetVal = Replace(strRetVal, "~", "")
        strRetVal = Replace(strRetVal, ";", "")
        strRetVal = Replace(strRetVal, """", "")
        strRetVal = Replace(strRetVal, vbCrLf, " ")

        If iConvertProperCase = 0 Then
            'convert to proper case
            strRetVal = StrConv(strRetVal, VbStrConv.ProperCase)
        Else
            strRetVal = StrConv(strRetVal, VbStrConv.None)
        End If

        ReplaceFixedCharacters = strRetVal


    End Function

    ''' <summary>
    ''' Creates a new instance of the form whose type name is given. A name that already resolves,
    ''' such as a fully namespaced name in this assembly, is used as is. Otherwise the application's
    ''' product name is added in front as the namespace and the lookup is retried, ignoring case.
    ''' Only that second path catches errors and returns Nothing; in the first, a type that is not a
    ''' Form raises from CType.
    ''' </summary>
    Public Function GetFormByName(ByVal FormName As String) As Form

        Dim found As Type = Type.[GetType](FormName, False)

        If found Is Nothing Then

            Dim str As String = Application.ProductName & "." & FormName
            Try
                found = Type.GetType(str, True, True)
                Return CType(Activator.CreateInstance(found), Form)
            Catch ex As Exception
                Return Nothing
            End Try
        Else
            Return CType(Activator.CreateInstance(found), Form)
        End If

    End Function

    ''' <summary>
    ''' Returns the first table and assumes there is one. An empty data set raises an error from the
    ''' Tables indexer.
    ''' </summary>
    Public Function ExtractTable(ByVal Dataset As DataSet) As DataTable

        Return Dataset.Tables(0)
    End Function

    ''' <summary>
    ''' Formats an amount with Indian digit grouping: the last three integer digits form one group
    ''' and earlier digits are grouped in pairs. Format first renders the number with the fixed
    ''' decimals and the decimal part is split off. The integer digits are then copied into
    ''' strIndArr from the right, two at a time, and joined with commas. For 1234567.89 with two
    ''' decimals the result is 12,34,567.89; for 123456 with none it is 1,23,456.
    ''' </summary>
    Public Function FormatIndian(ByVal Amount As Double, ByVal iNoOfDigitAfterDecimal As Integer) As String

        Dim iLength As Integer = 0
        Dim i As Long = 0
        Dim j As Long = 0
        Dim strAfterDecimal As String = ""
        Dim strNumber As String = ""
        Dim strIndArr() As String

        If iNoOfDigitAfterDecimal > 0 Then
            strAfterDecimal = "." & Replace(Space(iNoOfDigitAfterDecimal), " ", "0")
        End If

        ' The "#" pattern writes no digit before the point for amounts below 1, so 0.5 with two
        ' decimals gives ".50".
        strNumber = Format(Amount, "#" & strAfterDecimal)
        ' iLength counts the point plus the decimals. With two decimals, the last three characters
        ' (".89") are cut off into strAfterDecimal.
        iLength = IIf(iNoOfDigitAfterDecimal > 0, iNoOfDigitAfterDecimal + 1, 0)
        If iLength > 0 Then
            strAfterDecimal = Mid(strNumber, Len(strNumber) - iLength + 1, iLength)
            strNumber = Mid(strNumber, 1, (Len(strNumber) - iLength))
        End If

        ' Integer parts of up to three characters need no separator and are returned directly.
        If Len(strNumber) < 4 Then
            Return strNumber & strAfterDecimal
        End If

        ' The final three digits take the last slot and each earlier pair one more slot. Seven
        ' digits give i = 2 and three slots: "12", "34", "567".
        i = (Len(strNumber) - 2) \ 2
        ReDim strIndArr(i)
        strIndArr(i) = Mid(strNumber, (Len(strNumber) - 2))
        j = (Len(strNumber) - 4)

        Do While j > 0
            i = i - 1
            strIndArr(i) = Mid(strNumber, j, 2)
            j = j - 2
        Loop
        ' When j stops at 0, a single leading digit is left over, as with 123456, where "1" goes
        ' into slot 0. When j ends at -1, the last pair already began at the first character.
        If j = 0 Then
            strIndArr(0) = strNumber.Substring(0, 1)
        End If

        FormatIndian = Join(strIndArr, ",") & strAfterDecimal
        strIndArr = Nothing

    End Function

    ''' <summary>
    ''' Appends strTemp to arr only when it is not already there. The array is sorted first because
    ''' BinarySearch needs sorted input. The new item goes on the end, so arr stays unsorted until
    ''' the next call sorts it again. ReDim Preserve on the ByRef parameter replaces the caller's
    ''' array. arr must not be Nothing, because Sort and UBound need an array.
    ''' </summary>
    Public Sub SearchAndAddDataInArray(ByRef arr() As String, ByVal strTemp As String)

        Array.Sort(arr)

        If Array.BinarySearch(arr, strTemp) < 0 Then
            ReDim Preserve arr(UBound(arr) + 1)
            arr(UBound(arr)) = strTemp
        End If

    End Sub

    ''' <summary>
    ''' Builds the date part of a voucher number for a numbering scheme. "Yearly" gives the
    ''' two-digit year, "Monthly" adds a two-digit month and "Daily" adds a two-digit day. For 5
    ''' March 2024 these are "24", "2403" and "240305". Any other scheme name returns an empty
    ''' string.
    ''' </summary>
    Public Function GetYMD(ByVal dtVchDate As DateTime, ByVal strNumberSystem As String) As String

        'This Function Have Returnable Variable So .......
        Dim strMonth As String = ""
        Dim strDay As String = ""
        Dim strYear As String = ""
        Dim strReturn As String = ""

        Select Case strNumberSystem
            Case "Yearly"

                'Seperate Number System into Its Individual Date Parts
                strYear = dtVchDate.Year.ToString.Substring(2)
                strReturn = IIf(strYear.Length() = 1, "0", "") & strYear

            Case "Monthly"
                strYear = dtVchDate.Year.ToString.Substring(2)
                strMonth = dtVchDate.Month.ToString()
                strMonth = (IIf(strMonth.Length() = 1, "0", "") & strMonth)
                strReturn = strYear & strMonth

            Case "Daily"
                strYear = dtVchDate.Year.ToString.Substring(2)
                strMonth = dtVchDate.Month.ToString()
                strMonth = (IIf(strMonth.Length() = 1, "0", "") & strMonth)
                strDay = dtVchDate.Day.ToString()
                strDay = (IIf(strDay.Length() = 1, "0", "") & strDay)
                strReturn = strYear & strMonth & strDay

        End Select

        GetYMD = strReturn

    End Function

#End Region

    Public Sub DeleteFile(ByVal strFileName As String)

    End Sub

    ''' <summary>
    ''' Copies the chosen location from row 0 of GLOBAL_arrList into GLOBAL_HashTable, using offsets
    ''' back from the last column index. When that index is above 3, the current location (and,
    ''' while modifying, the modify location) comes from last-3, its name from last-4 and the
    ''' warehouse from last-1. At 2 or 3, the name comes from last-1 and the warehouse is set to 1.
    ''' In that case the current location comes from the last column, except during modification,
    ''' when MLModifyLocation takes the last column and MLCurrentLocation takes last-3.
    ''' </summary>
    Public Sub SelectLocation(Optional ByVal bWithWarehouse As Boolean = True, Optional ByVal bDuringModification As Boolean = False)

        'Administrator form
        If bWithWarehouse = True Then

        End If

        ' Nothing is stored when the list is Nothing or its last column index is 1 or less.
        If Not GLOBAL_arrList Is Nothing Then
            If UBound(GLOBAL_arrList, 2) > 1 Then
                If (bDuringModification) Then
                    If UBound(GLOBAL_arrList, 2) > 3 Then
                        HashTableAddOrUpdate(HTKey.MLModifyLocation, GLOBAL_arrList(0, UBound(GLOBAL_arrList, 2) - 3))
                        HashTableAddOrUpdate(HTKey.MLCurrentLocation, GLOBAL_arrList(0, UBound(GLOBAL_arrList, 2) - 3))
                        HashTableAddOrUpdate(HTKey.MLCurrentLocationName, GLOBAL_arrList(0, UBound(GLOBAL_arrList, 2) - 4))

                        'If warehouse make it Department Location or else location id make it warehouse id
                        HashTableAddOrUpdate(HTKey.WarehouseID, GLOBAL_arrList(0, UBound(GLOBAL_arrList, 2) - 1)) 'TILL 140828-2276
                    Else
                        HashTableAddOrUpdate(HTKey.MLModifyLocation, GLOBAL_arrList(0, UBound(GLOBAL_arrList, 2)))
                        HashTableAddOrUpdate(HTKey.MLCurrentLocation, GLOBAL_arrList(0, UBound(GLOBAL_arrList, 2) - 3))
                        HashTableAddOrUpdate(HTKey.MLCurrentLocationName, GLOBAL_arrList(0, UBound(GLOBAL_arrList, 2) - 1))

                        'If warehouse make it Department Location or else location id make it warehouse id
                        HashTableAddOrUpdate(HTKey.WarehouseID, 1) 'TILL 140828-2276
                    End If
                Else
                    If UBound(GLOBAL_arrList, 2) > 3 Then
                        HashTableAddOrUpdate(HTKey.MLCurrentLocation, GLOBAL_arrList(0, UBound(GLOBAL_arrList, 2) - 3))
                        HashTableAddOrUpdate(HTKey.MLCurrentLocationName, GLOBAL_arrList(0, UBound(GLOBAL_arrList, 2) - 4))
                        'If warehouse make it Department Location or else location id make it warehouse id
                        HashTableAddOrUpdate(HTKey.WarehouseID, GLOBAL_arrList(0, UBound(GLOBAL_arrList, 2) - 1)) 'TILL 140828-2276
                    Else
                        HashTableAddOrUpdate(HTKey.MLCurrentLocation, GLOBAL_arrList(0, UBound(GLOBAL_arrList, 2)))
                        HashTableAddOrUpdate(HTKey.MLCurrentLocationName, GLOBAL_arrList(0, UBound(GLOBAL_arrList, 2) - 1))
                        'If warehouse make it Department Location or else location id make it warehouse id
                        HashTableAddOrUpdate(HTKey.WarehouseID, 1) 'TILL 140828-2276
                    End If

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Finds the neighbouring voucher for record paging and stores its date, serial and number in
    ''' GLOBAL_HashTable under LastDate, LastSerial and LastVoucher. PageUp looks at dates on or
    ''' before dtVchDate and, when iSerialNumber is above 0, at serials below it. PageDown looks at
    ''' dates on or after that date and at higher serials. When nothing matches, the three keys keep
    ''' their old values.
    ''' </summary>
    Public Sub RecordMovement(ByVal strTableName As String, ByVal iMove As PageUpDown, ByVal iVchID As Integer, ByVal dtVchDate As Date, Optional ByVal iSerialNumber As Double = 0)

        Dim rsTemp As New DataSet
        Dim rsTemp1 As New DataSet
        Dim strDate As String
        Dim strQuery As String = ""

        ' Both sides are cut down to a date without time by converting to text in style 101 and
        ' back. Vouchers on the same day therefore compare equal whatever their time.
        strQuery = "SELECT TOP 1 SerialNumber, VchNumber, CONVERT(Char, VoucherDate , 101) AS VoucherDate FROM " & strTableName & " WHERE VoucherID = " & iVchID & " AND CONVERT(DateTime, CONVERT(Char, VoucherDate , 101), 101) "
        ' dtVchDate is concatenated as culture-formatted text and parsed with style 101. This only
        ' lines up because SetDateSettingsOnProgramStart requires an M/d/yyyy short date pattern.
        strQuery &= IIf(iMove = PageUpDown.PageUp, " <= ", " >= ") & " CONVERT(DateTime, '" & dtVchDate & "', 101) "

        If iSerialNumber > 0 Then
            strQuery &= IIf(iMove = PageUpDown.PageUp, "AND SerialNumber < ", "AND SerialNumber > ") & iSerialNumber
        End If

        ' Sorted on VoucherDate and then SerialNumber, descending for PageUp and ascending for
        ' PageDown, so TOP 1 is taken from the requested direction.
        strQuery &= " ORDER BY VoucherDate "
        If iMove = PageUpDown.PageUp Then strQuery &= " DESC "
        strQuery &= ", SerialNumber "
        If iMove = PageUpDown.PageUp Then strQuery &= " DESC "


        rsTemp = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, strQuery)

        If rsTemp.Tables(0).Rows.Count > 0 Then

            ' A second look-up runs only when a previous LastDate is stored (1/1/1900 stands for
            ' none) and it differs from the date just found. A row from that look-up replaces the
            ' first result, and the method returns early.
            If GLOBAL_HashTable.Item(HTKey.LastDate).ToString <> "1/1/1900" Then
                If GLOBAL_HashTable.Item(HTKey.LastDate).ToString <> rsTemp.Tables(0).Rows(0)("VoucherDate") Then

                    ' This query has no serial filter. PageUp takes the latest voucher on or
                    ' before the found date; PageDown takes the first voucher on a date strictly
                    ' after the stored LastDate.
                    strQuery = "SELECT TOP 1 SerialNumber, VchNumber, CONVERT(Char, VoucherDate , 101) AS VoucherDate FROM " & strTableName & " WHERE VoucherID = " & iVchID & " AND "
                    If iMove = PageUpDown.PageUp Then
                        strQuery &= " CONVERT(DateTime, CONVERT(Char, VoucherDate , 101), 101) <= CONVERT(DateTime, '" & rsTemp.Tables(0).Rows(0)("VoucherDate") & "', 101) "
                    Else
                        strQuery &= " CONVERT(DateTime, CONVERT(Char, VoucherDate , 101), 101) > CONVERT(DateTime, '" & GLOBAL_HashTable.Item(HTKey.LastDate).ToString & "', 101) "
                    End If
                    strQuery &= " ORDER BY VoucherDate "
                    If iMove = PageUpDown.PageUp Then strQuery &= " DESC "
                    strQuery &= ", SerialNumber "
                    If iMove = PageUpDown.PageUp Then strQuery &= " DESC "

                    rsTemp1 = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, strQuery)

                    If rsTemp1.Tables(0).Rows.Count > 0 Then
                        HashTableAddOrUpdate(HTKey.LastDate, rsTemp1.Tables(0).Rows(0)("VoucherDate"))
                        HashTableAddOrUpdate(HTKey.LastSerial, rsTemp1.Tables(0).Rows(0)("SerialNumber"))
                        HashTableAddOrUpdate(HTKey.LastVoucher, rsTemp1.Tables(0).Rows(0)("VchNumber"))
                        Exit Sub
                    End If
                End If
            End If

            ' Reached when the second look-up did not run or returned nothing, so the first
            ' query's row is stored.
            HashTableAddOrUpdate(HTKey.LastDate, rsTemp.Tables(0).Rows(0)("VoucherDate"))
            HashTableAddOrUpdate(HTKey.LastSerial, rsTemp.Tables(0).Rows(0)("SerialNumber"))
            HashTableAddOrUpdate(HTKey.LastVoucher, rsTemp.Tables(0).Rows(0)("VchNumber"))

        End If

    End Sub

    Public Sub SetMDIDate(ByVal strDate As String)

    End Sub


    ''' <summary>
    ''' Upsert into REST_HashTable: an existing key has its value replaced and a new key is added,
    ''' so callers never hit the duplicate-key error that Add raises.
    ''' </summary>
    Public Sub RestHashTableAddOrUpdate(ByVal Key As Object, ByVal Value As Object)

        If REST_HashTable.ContainsKey(Key) Then
            REST_HashTable(Key) = Value
        Else
            REST_HashTable.Add(Key, Value)
        End If

    End Sub

    ''' <summary>
    ''' Same upsert for GLOBAL_HashTable; every settings write in this module goes through it. Keys
    ''' are compared with Equals, so HTKey.LastDate and the Integer 30 are different keys.
    ''' </summary>
    Public Sub HashTableAddOrUpdate(ByVal Key As Object, ByVal Value As Object)

        If GLOBAL_HashTable.ContainsKey(Key) Then
            GLOBAL_HashTable(Key) = Value
        Else
            GLOBAL_HashTable.Add(Key, Value)
        End If

    End Sub

    ''' <summary>
    ''' Joins prefix, date part and number with slashes, so "INV", "2403" and "17" give
    ''' "INV/2403/17". An empty prefix is left out. A date part of two characters or fewer is also
    ''' left out, so the two-digit year from a "Yearly" GetYMD does not appear.
    ''' </summary>
    Public Sub SetMDIVoucherNumber(ByVal strPrefix As String, ByVal strYMD As String, ByVal strVchNumber As String)

        Dim strTemp As String = ""

        If strPrefix.Length > 0 Then
            strTemp = Trim(strPrefix) & "/"
        End If
        If strYMD.Length > 2 Then
            strTemp = strTemp & strYMD & "/"
        End If
        strTemp = strTemp & strVchNumber

    End Sub

#Region "Function for sending / receiving data"

    'Checks for proper IP format
    Public Function IsIP(ByVal TestAddress As String) As Boolean
        ' Accepts only text made of exactly four dot-separated parts, each containing only digits
        ' and each no larger than 255. Any runtime error jumps to lblerr and leaves the result
        ' False.
        Dim n As Integer
        Dim tVal As String
        Dim tAsc As Double
        Dim D1, D2, D3 As Integer

        IsIP = False
        On Error GoTo lblerr
        ' A leading point or colon, or a trailing point, fails before any parsing.
        If TestAddress.Substring(0, 1) = "." Or TestAddress.Substring(0, 1) = ":" Then Exit Function
        If TestAddress.Substring(TestAddress.Length - 1, 1) = "." Then Exit Function

        ' Every character other than a point must be a digit, ASCII 48 to 57.
        For n = 0 To TestAddress.Length - 1
            tVal = TestAddress.Substring(n, 1)
            If tVal <> "." Then
                tAsc = Asc(tVal)
                If tAsc > 57 Or tAsc < 48 Then Exit Function
            End If
        Next n

        ' D1 to D3 are the 1-based positions of the first three points. A fourth point fails the
        ' next test. Text with fewer than three points fails either there, because InStr restarts
        ' from position 1 and finds the first point again, or through the error handler when a
        ' part length comes out negative.
        D1 = InStr(1, TestAddress, ".")
        D2 = InStr(D1 + 1, TestAddress, ".")
        D3 = InStr(D2 + 1, TestAddress, ".")
        If InStr(D3 + 1, TestAddress, ".") Then Exit Function
        ' Each part is read with Val and must not exceed 255.
        tAsc = Val(Left(TestAddress, D1 - 1))
        If tAsc > 255 Or tAsc < 0 Then Exit Function
        tAsc = Val(Mid(TestAddress, D1 + 1, D2 - D1 - 1))
        If tAsc > 255 Or tAsc < 0 Then Exit Function
        tAsc = Val(Mid(TestAddress, D2 + 1, D3 - D2 - 1))
        If tAsc > 255 Or tAsc < 0 Then Exit Function
        tAsc = Val(Right(TestAddress, Len(TestAddress) - D3))
        If tAsc > 255 Or tAsc < 0 Then Exit Function
        IsIP = True

lblerr:
    End Function

    ''' <summary>
    ''' Turns an interval setting into milliseconds for a timer. A plain number is taken as minutes,
    ''' so "5" gives 300000. A result of zero or less, or any error, falls back to 300000, which is
    ''' five minutes.
    ''' </summary>
    Public Function InitializeTimer(ByVal Interval As String) As Long    'Read Timer Interval from the *.INI file

        Dim lSecs As Long
        Dim lMins As Long
        Dim lTimeOutSeconds As Long
        Dim lTimeOutMins As Long
        Dim strArray() As String
        Dim lTmp As Long

        lSecs = 0
        lTimeOutMins = 0
        lTimeOutSeconds = 0
        lTmp = 0

        Try
            If InStr(Interval, ":") > 0 Then    ''Time Interval Stored into Mins : Sec Format -- This Condition can be avoided
                strArray = Split(Interval, ":")
                If IsNumeric(strArray(0)) Then
                    lTimeOutMins = CInt(strArray(0)) * 60   ' calculate number of Mins
                    lSecs = lTimeOutMins * 60    ''caluclated into Seconds      ':00' ''allways set the minimum timer
                End If

                If IsNumeric(strArray(1)) Then
                    lTimeOutSeconds = CInt(strArray(1)) * 60
                End If
                InitializeTimer = (lSecs + lTimeOutSeconds) * 1000   ''caculated into milli secs
                If InitializeTimer <= 0 Then InitializeTimer = 300000
            Else
                If IsNumeric(Interval) Then
                    ' Interval is a String multiplied by 60 through implicit conversion, so a
                    ' fractional value such as "1.5" becomes 90 seconds.
                    lSecs = (Interval * 60)
                End If
                InitializeTimer = (lSecs) * 1000
                If InitializeTimer <= 0 Then InitializeTimer = 300000
            End If

        Catch ex As Exception
            InitializeTimer = 300000
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Reads an RRGGBB hex string, with or without a leading #, into an opaque Color: "#FF8000"
    ''' gives red 255, green 128, blue 0. Text shorter than six characters after removing # gives
    ''' BurlyWood, and characters beyond the sixth are ignored. An invalid hex digit is caught, and
    ''' the function then returns the default Color value, Color.Empty.
    ''' </summary>
    Public Function Hex2Color(ByVal strColor As String) As Color

        Try
            strColor = Replace(strColor, "#", "")
            If strColor.Length < 6 Then
                Return Color.BurlyWood  ''DEFAULT COLOR
            End If
            Dim R As String = strColor.Substring(0, 2)
            Dim G As String = strColor.Substring(2, 2)
            Dim B As String = strColor.Substring(4, 2)

            Dim C As Color = System.Drawing.Color.FromArgb(Convert.ToInt32(R, 16), Convert.ToInt32(G, 16), Convert.ToInt32(B, 16))

            Return C
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Reverse of Hex2Color. Each byte becomes two uppercase hex digits, padded with a leading
    ''' zero, so (255, 8, 0) gives "#FF0800".
    ''' </summary>
    Public Function RGB2Hex(ByVal R As Byte, ByVal G As Byte, ByVal B As Byte) As String

        On Error GoTo err__rgb2Hex

        Dim Rx, Gx, Bx 'As Variant

        Rx = Hex(R)
        If Len(Rx) < 2 Then Rx = "0" & Rx

        Gx = Hex(G)
        If Len(Gx) < 2 Then Gx = "0" & Gx

        Bx = Hex(B)
        If Len(Bx) < 2 Then Bx = "0" & Bx

        RGB2Hex = "#" & Rx & Gx & Bx

        Exit Function
err__rgb2Hex:

    End Function

    ''' <summary>
    ''' Walks the group tree under parentId depth first, in GroupID order. For each active child
    ''' group it appends ",&lt;GroupID&gt;" to List and recurses into that child before moving to
    ''' the next sibling. Starting from an empty List, a parent with children 5 and 8, where 5 has
    ''' child 12, yields ",5,12,8". Each level opens its own connection.
    ''' </summary>
    Public Function CreateSundryCreditorslist(ByVal parentId As Integer, ByVal List As String) As String
        Dim adpAccountMaster As New SqlDataAdapter
        Dim cmdAccountMaster As SqlCommand
        Dim dtAccountMaster As New DataTable
        Dim strSqlString As String = ""
        strSqlString = "Select * from GroupMaster where IsActive = 1 and ParentGroupId=" & parentId & " order by GroupID"

        cmdAccountMaster = New SqlCommand(strSqlString, New SqlConnection(GLOBAL_HashTable.Item(HTKey.ConnectionString)))
        cmdAccountMaster.Connection.Open()
        cmdAccountMaster.ExecuteNonQuery()

        adpAccountMaster.SelectCommand = cmdAccountMaster
        adpAccountMaster.Fill(dtAccountMaster)

        cmdAccountMaster.Connection.Close()
        
        
        If dtAccountMaster.Rows.Count > 0 Then
            Dim i As Integer
            For i = 0 To dtAccountMaster.Rows.Count - 1
                ' Appending before recursing puts each group ahead of its descendants.
                List = List + "," & dtAccountMaster.Rows(i)("GroupID")
                List = CreateSundryCreditorslist(dtAccountMaster.Rows(i)("GroupID"), List)
            Next
        End If
        Return List
    End Function

#Region "SupportFile Option Related"

    ''' <summary>
    ''' Returns the text of the option element whose numeric ID matches iOptionID, or an empty
    ''' string. strXML is parsed into the shared xElementTemp. For each child element, the part of
    ''' its name after the first five characters is read with Val and compared with the ID, so a
    ''' name of five letters followed by 452 matches ID 452. When several elements match, the last
    ''' one wins. Malformed XML, or a name shorter than five characters, raises inside the Try and
    ''' returns an empty string.
    ''' </summary>
    Public Function GetOptionData(ByVal strXML As String, ByVal iOptionID As OptionID) As String

        Dim strValue As String = ""

        Try
            xElementTemp = XElement.Parse(strXML)

            For Each xe In xElementTemp.Elements()

                If Val(xe.Name.LocalName.Substring(5)) = iOptionID Then
                    strValue = xe.Value
                End If
            Next
            ' RemoveAll empties the shared element, so the parsed document is not kept after the
            ' call.
            xElementTemp.RemoveAll()
            Return strValue
        Catch ex As Exception
            Return ""
        End Try
    End Function

 
#End Region

    Public Function GetQueryOfFile(ByVal strString As String, ByVal strCaption As String) As String

        'To get the From Phrases Till When Condition
        'Extract Only From Phrase

        Dim strRetVal As String = strString
        strRetVal = strRetVal.Replace("',", "~")
        strRetVal = strRetVal.Substring(0, strRetVal.Length - 1) & "~"

        Dim iLength As Integer = strString.Length - strRetVal.Length + 1
        Dim strChar As String = ""

        For i As Integer = 1 To iLength


        Next

    End Function

    ''' <summary>
    ''' Returns the text of the root's last child element. Earlier children are read and
    ''' overwritten, and an empty string comes back when there are no children or the XML fails to
    ''' parse.
    ''' </summary>
    Public Function CreateWhereConditionFromXML(ByVal strXML As String) As String

        Dim strValue As String = ""
        Try
            xElementTemp = XElement.Parse(strXML)
            For Each xe In xElementTemp.Elements()
                strValue = xe.Value
            Next
            xElementTemp.RemoveAll()
            Return strValue
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Lists preview format files. The condition text from strTemp's XML is passed to
    ''' GetQueryOfFile, every file in the application's Format folder becomes a literal row, and the
    ''' two are joined on the file name and ordered by Counter. Returns Nothing when the XML yields
    ''' no condition or the query returns no rows.
    ''' </summary>
    Public Function PickPreviewFile(ByVal strTemp As String) As Array

        Dim rsTemp As DataSet
        Dim arrFiles(1) As String
        Dim strQuery As String = ""

        strTemp = CreateWhereConditionFromXML(strTemp)

        If strTemp.Length > 0 Then

            Dim strQueryFile As String = GetQueryOfFile(strTemp, "Files")
            strTemp = ""

            Dim searchPattern As String = "*.*"

            Dim di As New DirectoryInfo(My.Application.Info.DirectoryPath & "\Format")
            Dim fiArr As IO.FileInfo() = di.GetFiles(searchPattern)

            Dim fri As IO.FileInfo

            ' Each file name becomes a "SELECT 'name' AS [Files]" row joined with UNION ALL.
            ' Single quotes in names are doubled so the text stays valid SQL. An empty Format
            ' folder leaves strTemp empty.
            For Each fri In fiArr
                strTemp &= IIf(strTemp.Length > 0, " UNION ALL ", "") & "SELECT '" & Replace(fri.Name, "'", "''") & "' AS [Files] "
            Next

            strTemp = " SELECT X.Files AS [Name], Y.Counter FROM (" & strTemp & ") AS X INNER JOIN (" & strQueryFile & ") AS Y ON X.Files = Y.Files ORDER BY Counter "

        Else
            'Not to Fill Any Thing 
            Return Nothing
        End If

        rsTemp = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, strTemp)
        Dim dataTable As DataTable = rsTemp.Tables(0)

        ' arrFiles starts with two slots, and each row is written to the current last slot, which
        ' grows by one from the second row on. The first row therefore lands at index 1 and later
        ' rows follow it.
        If rsTemp.Tables(0).Rows.Count > 0 Then
            For i As Integer = 0 To dataTable.Rows.Count - 1
                If i > 0 Then
                    ReDim Preserve arrFiles(UBound(arrFiles) + 1)
                End If
                arrFiles(UBound(arrFiles)) = dataTable.Rows(i)(0).ToString
            Next
        Else
            Return Nothing
        End If

        dataTable = Nothing
        PickPreviewFile = arrFiles

    End Function

    ''' <summary>
    ''' Maps digits after the decimal point to iCellType codes: 0 to Number (4), 1 to 5, 2 to 6 and
    ''' 3 to 7. Any other count returns 0.
    ''' </summary>
    Public Function GetDataTypeID(ByVal iDigit As Integer) As Integer
        Dim iResult As Integer = 0
        Select Case iDigit
            Case 0
                iResult = 4
            Case 1
                iResult = 5
            Case 2
                iResult = 6
            Case 3
                iResult = 7
        End Select

        GetDataTypeID = iResult
    End Function

    ''' <summary>
    ''' Display format for 0 to 3 decimals. Three decimals give "###0.000", so 5 shows as 5.000; 0
    ''' gives "##". Other counts return an empty string.
    ''' </summary>
    Public Function GetDataFormat(ByVal iDigit As Integer) As String
        Dim iResult As String = ""
        Select Case iDigit
            Case 0
                iResult = "##"
            Case 1
                iResult = "###0.0"
            Case 2
                iResult = "###0.00"
            Case 3
                iResult = "###0.000"
        End Select

        GetDataFormat = iResult
    End Function

    ''' <summary>
    ''' Zero written with the same number of decimals, for example "0.00" for 2. Other counts return
    ''' an empty string.
    ''' </summary>
    Public Function GetDataDefault(ByVal iDigit As Integer) As String
        Dim iResult As String = ""
        Select Case iDigit
            Case 0
                iResult = "0"
            Case 1
                iResult = "0.0"
            Case 2
                iResult = "0.00"
            Case 3
                iResult = "0.000"
        End Select

        GetDataDefault = iResult
    End Function

    ''' <summary>
    ''' GZip-compresses the UTF-8 bytes of the text and returns the compressed bytes. The GZipStream
    ''' must be closed before ToArray, because closing it writes the last compressed block and the
    ''' gzip trailer; reading the MemoryStream earlier would give truncated data. ToArray still
    ''' works after Close has also closed the MemoryStream.
    ''' </summary>
    Public Function CompressData(ByVal strxml As String) As Byte()
        'Translate Text into bytes
        Dim utf8 As System.Text.Encoding = System.Text.Encoding.UTF8
        Dim ByteArray() As Byte = utf8.GetBytes(strxml)

        'Compress the bytes into a memory stream
        Dim mstream As New System.IO.MemoryStream

        Dim gzStream As System.IO.Compression.GZipStream
        gzStream = New System.IO.Compression.GZipStream(mstream, System.IO.Compression.CompressionMode.Compress)
        gzStream.Write(ByteArray, 0, ByteArray.Length)
        gzStream.Close()

        'Get the compressed bytes from the memory stream
        Dim mOut() As Byte
        mOut = mstream.ToArray()
        mstream.Dispose()

        Return mOut

    End Function

    ''' <summary>
    ''' Gunzips the bytes into memory and deserialises a DataSet with BinaryFormatter, limited by
    ''' DataSetBinder to the types it allows. Position must be reset to 0 because CopyTo leaves the
    ''' stream at its end. Input that is not gzip data, or that names another type, raises an
    ''' exception to the caller.
    ''' </summary>
    Public Function DeCompressDataSet(ByVal byteArray As Byte()) As DataSet
        Using ms = New MemoryStream(byteArray)
            Using sr = New GZipStream(ms, CompressionMode.Decompress)
                Dim mstream As New MemoryStream()
                sr.CopyTo(mstream)
                Dim f As IFormatter = New BinaryFormatter() With {.Binder = New DataSetBinder()}
                mstream.Position = 0
                Return DirectCast(f.Deserialize(mstream), DataSet)
            End Using
        End Using
    End Function

    ''' <summary>Lets the formatter make only the types a DataSet is written with: those of System.Data and its Version.</summary>
    Private Class DataSetBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' System.Version resolves to itself. Any other name must be a type in the assembly that
        ''' defines DataSet, looked up by full name with the requested assembly name ignored.
        ''' Anything else throws SerializationException, which stops deserialisation.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim t As Type = If(typeName = GetType(Version).FullName, GetType(Version), GetType(DataSet).Assembly.GetType(typeName))
            If t Is Nothing Then Throw New SerializationException("Type not allowed in a data set: " & typeName)
            Return t
        End Function
    End Class

    ''Retrives Registry Key Value by taking HKEY, Key Path and Value Name as Input.
    Public Function GetRegValue(ByVal Hive As RegistryHive, ByVal Key As String, ByVal ValueName As String, Optional ByRef ErrInfo As String = "") As String

        ' Maps the RegistryHive value to its base key, opens Key read-only and returns the named
        ' value as text. A missing key leaves the result empty. Any exception while opening or
        ' reading stores its message in ErrInfo. The opened subkey is closed in Finally on every
        ' path.
        Dim rkBase As RegistryKey = Nothing
        Dim rkKey As RegistryKey = Nothing
        Dim oRet As String = ""

        If Hive = RegistryHive.ClassesRoot Then
            rkBase = Registry.ClassesRoot
        ElseIf Hive = RegistryHive.CurrentConfig Then
            rkBase = Registry.CurrentConfig
        ElseIf Hive = RegistryHive.CurrentUser Then
            rkBase = Registry.CurrentUser
        ElseIf Hive = RegistryHive.DynData Then
            rkBase = Registry.DynData
        ElseIf Hive = RegistryHive.LocalMachine Then
            rkBase = Registry.LocalMachine
        ElseIf Hive = RegistryHive.PerformanceData Then
            rkBase = Registry.PerformanceData
        ElseIf Hive = RegistryHive.Users Then
            rkBase = Registry.Users
        End If

        Try
            rkKey = rkBase.OpenSubKey(Key)
            If Not rkKey Is Nothing Then
                oRet = rkKey.GetValue(ValueName)
            End If
        Catch ex As Exception
            ErrInfo = ex.Message
        Finally
            If Not rkKey Is Nothing Then rkKey.Close()
        End Try


        Return oRet
    End Function

#Region "Callout Related"
#End Region

#Region "DatabaseProcedure Related"
#End Region

    ''' <summary>
    ''' Returns the first column of the first row where strInputField equals strCriteria, or an
    ''' empty string. With bCheckTableField, the output field must exist in the table, and the input
    ''' field must too unless it is a number, which turns the condition into a constant comparison.
    ''' UpdateLocationData passes "Count(*)", 1 and 1 with the check off, giving SELECT Count(*) AS
    ''' Result FROM OutBoxData WHERE 1 = 1.
    ''' </summary>
    Public Function ReturnIDDesc(ByVal strTableName As String, ByVal strOutputField As String, ByVal strInputField As String, ByVal strCriteria As Integer, Optional ByVal bCheckTableField As Boolean = True) As String

        Dim rsTemp As New DataSet
        Dim strQuery As String = ""
        Dim strResult As String = ""

        If bCheckTableField = True Then
            ' Count(*) is not a column, so calls like the one above must pass False to skip this
            ' check.
            If CheckTableOrFieldInData(strTableName, strOutputField) = False Then
                Return strResult
            End If

            If (CheckTableOrFieldInData(strTableName, strInputField) = False) And (IsNumeric(strInputField) = False) Then
                Return strResult
            End If
        End If

        strQuery = "SELECT " & strOutputField & " AS Result FROM " & strTableName & " WHERE " & strInputField & " = " & strCriteria & ""
        rsTemp = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, strQuery)
        If rsTemp.Tables(0).Rows.Count > 0 Then
            strResult = rsTemp.Tables(0).Rows(0)(0).ToString
        End If
        ReturnIDDesc = strResult

    End Function

    ''' <summary>
    ''' Asks the database, through the parameterised clsSQL.CheckTableInData and
    ''' clsSQL.CheckFieldInTable queries, whether the table, or the field in that table, exists.
    ''' Returns True when the query gives any row. The local list hides the shared module-level
    ''' list, so the parameters added here do not reach other queries.
    ''' </summary>
    Public Function CheckTableOrFieldInData(ByVal strTableName As String, Optional ByVal strFieldName As String = "") As Boolean

        Dim rsTemp As New DataSet
        Dim strQuery As String = ""

        Dim list As New List(Of SqlParameter)

        clsUtility.AddInputParameter(list, "TableName", strTableName)

        If strFieldName = "" Then
            rsTemp = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, False, clsSQL.CheckTableInData, list)
        Else
            clsUtility.AddInputParameter(list, "FieldName", strFieldName)

            rsTemp = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, False, clsSQL.CheckFieldInTable, list)
        End If

        If rsTemp.Tables(0).Rows.Count > 0 Then
            CheckTableOrFieldInData = True
        Else
            CheckTableOrFieldInData = False
        End If
        rsTemp.Clear()

    End Function

#Region "Encrypt Function"

    Public Function EncryptVal(ByVal PlainText As String) As String

        EncryptVal = clsEncryptDecrypt.Encrypt(PlainText)

    End Function

    Public Function DecryptVal(ByVal CypherText As String) As String

        DecryptVal = clsEncryptDecrypt.Decrypt(CypherText)

    End Function

    Public Function CreateHash(ByVal CypherText As String) As String

        CreateHash = clsEncryptDecrypt.CreateHash(CypherText)

    End Function

#End Region

#Region "Remote Access"

    ''' <summary>
    ''' Returns the MAC address of the first IP-enabled network adapter that WMI reports, or an
    ''' empty string when none is found or the query fails.
    ''' </summary>
    Public Function ReturnMacInformation() As String
        Try

            Dim mc(), m1 As ManagementObject
            Dim mMacAddress As String = ""
            Dim strCmd As String = "SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = True"
            Dim Query As ManagementObjectSearcher = New ManagementObjectSearcher(strCmd)
            Dim moc As ManagementObjectCollection = Query.Get
            For Each m1 In moc
                mMacAddress = m1("MacAddress").ToString()
                Exit For
            Next m1
            Return mMacAddress
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Reports whether the service answers over HTTP. It drops the last four characters of
    ''' ServicePath and adds a nocache value from Environment.TickCount, so each request URL differs
    ''' and no cached reply is used. Returns True if DownloadString succeeds. Any failure, including
    ''' a path shorter than four characters, returns False.
    ''' </summary>
    Public Function CheckServicePORTStatus(ByVal ServicePath As String) As Boolean
        Dim Result As Boolean
        Dim ex As Exception = Nothing

        Result = False
        Try
            ServicePath = Mid(ServicePath, 1, ServicePath.Length - 4)
            Dim uri = New Uri(ServicePath & "?nocache=" & Environment.TickCount.ToString)
            Dim client = New WebClient()
            Dim Data As String = client.DownloadString(uri)
            Return True
        Catch ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Asks the remote service, set up by SetRemoteAccess for location 1 and ServicePath, which
    ''' LocationID its server table holds, and returns True only when it is 1. An error from
    ''' SetRemoteAccess is ignored and the default client is used instead. When the result has no
    ''' rows, the function falls out of the Try and returns the Boolean default, False.
    ''' </summary>
    Public Function CheckHOStatus(ByVal ServicePath As String) As Boolean
        Dim ConnectionResult As Boolean
        Dim rs As New DataSet

        Dim RemSS As New IxrinixService.Service1Client

        Try
            RemSS = SetRemoteAccess(1, ServicePath)
        Catch ex As Exception

        End Try

        rs = New DataSet

        Try
            With RemSS
                rs = DeCompressDataSet(.ExecuteDataset("", "Select LocationID from server", 0))
            End With

            If RemSS.State <> ServiceModel.CommunicationState.Closed Then
                RemSS.Close()
            End If

            If rs.Tables(0).Rows.Count > 0 Then
                If Val(rs.Tables(0).Rows(0)("locationID")) = 1 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            ' Abort is used after a failure because Close on a faulted WCF channel throws.
            RemSS.Abort()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same probe as CheckHOStatus, for iLocationID and with no service path. Returns True only
    ''' when the remote server table reports that same ID.
    ''' </summary>
    Public Function CheckLocationStatus(ByVal iLocationID As Integer) As Boolean
        Dim ConnectionResult As Boolean
        Dim rs As New DataSet

        Dim RemSS As New IxrinixService.Service1Client

        Try
            RemSS = SetRemoteAccess(iLocationID, "")
        Catch ex As Exception

        End Try

        rs = New DataSet

        Try
            With RemSS
                rs = DeCompressDataSet(.ExecuteDataset("", "Select LocationID from server", 0))
            End With

            If RemSS.State <> ServiceModel.CommunicationState.Closed Then
                RemSS.Close()
            End If

            If rs.Tables(0).Rows.Count > 0 Then
                If Val(rs.Tables(0).Rows(0)("locationID")) = iLocationID Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            RemSS.Abort()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a LocationMaster UPDATE to xElement that stamps a time with getDate(). With
    ''' bSendToServer and isLocal, it stamps IPLastSend on location 1. Without bSendToServer, it
    ''' stamps IPLastRecd on location 1 when isLocal, and otherwise IPLastSend on the default
    ''' location. With bSendToServer but not isLocal, only iLocationID 1 builds a statement: it
    ''' stamps IPLastRecd and stores the OutBoxData row count in PendingData for the default
    ''' location. For any other ID, strQuery stays empty and is still passed on.
    ''' </summary>
    Public Sub UpdateLocationData(ByRef xElement As XElement, ByVal bSendToServer As Boolean, ByVal isLocal As Boolean, Optional ByVal iLocationID As Integer = -1)
        Dim strQuery As String = ""

        If bSendToServer Then
            If isLocal Then
                strQuery = "UPDATE LocationMaster SET IPLastSend=getDate() where LocationID = 1"
            Else
                If iLocationID = 1 Then
                    ' ReturnIDDesc runs with the check off and 1 = 1 as the condition, so it
                    ' returns the total row count of OutBoxData as text, which Val turns into a
                    ' number.
                    Dim PendingCount As Integer = Val(ReturnIDDesc("OutBoxData", "Count(*)", 1, 1, False))
                    strQuery = "UPDATE LocationMaster SET " & _
                    "IPLastRecd=getDate()," & _
                    "PendingData=" & PendingCount & " where LocationID= " & GLOBAL_HashTable.Item(HTKey.MLDefaultLocation)
                End If
            End If
        Else
            If isLocal Then
                strQuery = "UPDATE LocationMaster SET IPLastRecd=getDate() where LocationID= 1"
            Else
                strQuery = "UPDATE LocationMaster SET IPLastSend=getDate() where LocationID= " & GLOBAL_HashTable.Item(HTKey.MLDefaultLocation)
            End If

        End If

        clsXmlUtility.AddXmlForQuery(xElement, strQuery)
    End Sub

    ''' <summary>
    ''' Working table for GetRemoteDependency. It is recreated at the start of each call and filled
    ''' by the recursive FindDependancyDataNew with one row per referenced-table query, holding its
    ''' Serial, join columns and SQL.
    ''' </summary>
    Dim dtDependancy As New DataTable

    ''' <summary>
    ''' Fetches, from the remote service at location 1, the PrimaryTable rows matching strWhere
    ''' together with the rows of every table they reference through foreign keys, and turns them
    ''' into outbox XML in RecvXMl. FindDependancyDataNew first collects one SELECT per reference
    ''' into dtDependancy. These are grouped by table into a multi-statement batch, the primary
    ''' table's query is added last, and the batch runs remotely in one call. On a remote error,
    ''' RDSError is set and RecvXMl becomes Nothing.
    ''' </summary>
    Public Sub GetRemoteDependency(ByRef RecvXMl As XElement, PrimaryTable As String, PrimaryColumn As String, strWhere As String, ByRef RDSError As Boolean)
        'Remote Service Status

        Dim Serial As Integer
        Dim TableName As String
        Dim Query As String
        Dim ReferenceColumn As String
        Dim JoinColumn As String
        Dim TransTable As String
        dtDependancy = New DataTable

        Dim serialColumn As DataColumn = New DataColumn("Serial", GetType(Integer))
        Dim tableNameColumn As DataColumn = New DataColumn("TableName", GetType(String))
        Dim parentColumn As DataColumn = New DataColumn("HeaderTableName", GetType(String))
        Dim queryColumn As DataColumn = New DataColumn("Query", GetType(String))
        Dim referenceColumnColumn As DataColumn = New DataColumn("ReferenceColumn", GetType(String))
        Dim joinColumnColumn As DataColumn = New DataColumn("JoinColumn", GetType(String))
        Dim transTableColumn As DataColumn = New DataColumn("TransTable", GetType(String))

        dtDependancy.Columns.Add(serialColumn)
        dtDependancy.Columns.Add(tableNameColumn)
        dtDependancy.Columns.Add(parentColumn)
        dtDependancy.Columns.Add(queryColumn)
        dtDependancy.Columns.Add(referenceColumnColumn)
        dtDependancy.Columns.Add(joinColumnColumn)
        dtDependancy.Columns.Add(transTableColumn)

        ' The walk starts with the primary table as its own main table, head table and initial
        ' FROM text, with Serial 10.
        FindDependancyDataNew(PrimaryTable, PrimaryTable, PrimaryTable, PrimaryTable, strWhere, "", "", 10, "")

        ' This local hides the module-level iLoopCounter.
        Dim iLoopCounter As Integer = 0
        Dim strQuery As String = ""
        Dim strQueryTable As String = ""
        Dim strAllQueries As String = ""

        Dim ListOfTables As New List(Of String)
        Dim RemSS As IxrinixService.Service1Client

        If dtDependancy.Rows.Count > 0 Then
            'Create Dataset of different types of transactions by different tables
            Dim dRows() As DataRow
            ' Ordering by Serial puts tables found further down the foreign-key chain first,
            ' because their Serial is lower. Sorting by TableName then brings each table's queries
            ' together for grouping.
            dRows = dtDependancy.Select("1 = 1", "Serial, TableName")
            If dRows.Length > 0 Then
                Dim dt As DataTable = dRows.CopyToDataTable()
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        While iLoopCounter < dt.Rows.Count
                            strQuery = ""
                            strQueryTable = dt.Rows(iLoopCounter)("TableName").ToString
                            Dim iCounter As Integer = 0
                            ' Consecutive rows for the same table are joined with UNION ALL. A
                            ' group stops after 21 queries, and the rest of that table's rows
                            ' start a new group, listed again under the same name. And does not
                            ' short-circuit, so dt.Rows(iLoopCounter) is read before the bound
                            ' test; the Exit While at the end of the body keeps the index in
                            ' range.
                            While strQueryTable = dt.Rows(iLoopCounter)("TableName").ToString And iLoopCounter < dt.Rows.Count
                                strQuery &= IIf(strQuery.Length > 0, " UNION ALL ", "") & dt.Rows(iLoopCounter)("Query").ToString

                                iLoopCounter += 1
                                iCounter += 1
                                If iLoopCounter >= dt.Rows.Count OrElse iCounter > 20 Then Exit While
                            End While
                            ' DISTINCT removes rows reached through more than one foreign key.
                            ' Each group is one statement ending in a semicolon, so the remote
                            ' call returns one result table per ListOfTables entry, in the same
                            ' order. CreateOutBoxXMLForDependency pairs them by position.
                            strQuery = "SELECT DISTINCT * FROM (" & strQuery & ") AS X; "
                            strAllQueries &= strQuery
                            ListOfTables.Add(strQueryTable)
                            If iLoopCounter >= dt.Rows.Count Then Exit While
                        End While
                    End If
                End If
            End If
        End If

        ' The primary table's rows come after every dependency.
        strAllQueries &= "Select * FROM " & PrimaryTable & " Where " & strWhere & ";"
        ListOfTables.Add(PrimaryTable)

        ' For TaxMaster the same statement is repeated with every occurrence of TaxMaster,
        ' including any in strWhere, replaced by TaxChild. This adds the child tax rows as one
        ' more result table.
        If PrimaryTable = "TaxMaster" Then
            strAllQueries &= Replace("Select * FROM " & PrimaryTable & " Where " & strWhere, "TaxMaster", "TaxChild")
            ListOfTables.Add("TaxChild")
        End If

        Dim ds As New DataSet
        RemSS = New IxrinixService.Service1Client
        Try
            ' This client replaces the one created above. Both the call and the decompression are
            ' inside the Try, so a failure in either sets RDSError.
            RemSS = SetRemoteAccess(1, "")
            ds = DeCompressDataSet(RemSS.ExecuteDataset("", strAllQueries, 0))
        Catch ex As Exception
            RDSError = True
            RecvXMl = Nothing
            Exit Sub
        End Try
        If RemSS.State <> ServiceModel.CommunicationState.Closed Then
            RemSS.Close()
        End If

        If Not ds Is Nothing Then
            RecvXMl = CreateOutBoxXMLForDependency(ListOfTables, ds)
        End If
    End Sub

    ''' <summary>
    ''' Builds, but does not run, SQL text that lists each named master table with its row count as
    ''' a literal: one "Select 'Table' as Master, n as DataCount" per table, joined with UNION.
    ''' Counts come from sysindexes rowcnt for the heap or clustered index (indid 0 or 1), so no
    ''' table is scanned. Returns an empty string when none of the tables exist.
    ''' </summary>
    Public Function GetmasterData() As String

        Dim strquery As String = "SELECT 'Master' AS TableType, o.Name AS Transactions , i.rowcnt AS [Rows]" & _
                                 " FROM sysobjects o, sysindexes i" & _
                                " WHERE i.id = o.id" & _
                                  " AND indid IN(0,1)" & _
                                  " AND xtype = 'u'" & _
                                  " AND o.name <> 'sysdiagrams' AND (o.Name = 'AccountMaster' OR o.Name = 'ProductMaster' OR  o.Name = 'CustomerMaster'" & _
                                  " OR o.Name = 'GroupMaster' OR o.Name = 'DepartmentMaster'" & _
                                  " OR o.Name =  'ProductGroupMaster' OR o.Name = 'SubGroupMaster'" & _
                                  " OR o.Name = 'BrandMaster' OR o.Name = 'CostCenterMaster'" & _
                                  " OR o.Name = 'VoucherMaster' OR o.Name = 'HolidayMaster'" & _
                                  " OR o.Name =  'WorkPlanMaster' OR o.Name = 'PayHeadMaster' OR o.Name = 'ElectionMaster' OR o.Name = 'AttendanceTypeMaster' OR o.Name = 'UnitMaster' OR o.Name = 'CurrencyMaster'" & _
                                  " OR o.Name = 'RestMenuMaster' OR o.Name = 'MatrixMaster' OR o.Name = 'WarehouseMaster' OR o.Name = 'LocationMaster' OR o.Name = 'UserMaster' OR o.Name = 'StationMaster' OR o.Name = 'DesignationMaster' OR o.Name = 'LayoutMaster' OR o.Name = 'TaxMaster' OR o.Name = 'SalesPersonMaster' OR o.Name = 'CardTypeMaster' OR o.Name = 'CustomerTypeMaster' OR o.Name = 'RestModifierMaster' OR o.Name = 'ForcedQuestionMaster' OR o.Name = 'ModeOfPayment' OR o.Name = 'ChargesMaster' OR o.Name = 'ElectionMaster' OR o.Name = 'PostMaster' OR o.Name = 'CancellationReasonMaster' OR o.Name = 'NominationMaster' OR o.Name = 'CountryMaster' OR  o.Name = 'StateMaster' OR o.Name = 'CityMaster')"

        Dim rs As New DataSet
        Dim strRetValue = ""
        rs = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, strquery)
        If rs.Tables(0).Rows.Count > 0 Then
            For iCounter As Integer = 0 To rs.Tables(0).Rows.Count - 1
                strRetValue &= IIf(strRetValue.Length > 0, " UNION ", "") & "Select '" & rs.Tables(0).Rows(iCounter)("Transactions") & "' as Master, " & rs.Tables(0).Rows(iCounter)("Rows") & " as DataCount"
            Next
        End If
        GetmasterData = strRetValue
    End Function

    ''' <summary>
    ''' Returns the name of the table's identity column from sys.columns, the first by name if there
    ''' are several. Returns an empty string when there is none or the query fails.
    ''' </summary>
    Private Function FindIDColumn(ByVal TableName As String) As String

        Dim IdColumn As New DataSet

        Dim strquery As String = "select distinct sc.Name [Identity Column] from sys.columns sc inner join sys.objects so on sc.object_id = so.object_id where is_Identity = 1 and so.name='" & TableName & "' order by 1"

        Try
            IdColumn = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, strquery)
            If IdColumn.Tables(0).Rows.Count > 0 Then
                FindIDColumn = IdColumn.Tables(0).Rows(0)(0).ToString
            Else
                FindIDColumn = ""
            End If
        Catch ex As Exception
            FindIDColumn = ""
        End Try


    End Function

    ''' <summary>
    ''' Returns the table's computed column names, sorted, for CreateOutBoxXMLForDependency to skip.
    ''' The array starts with two Nothing slots, and each name goes into the slot just below the new
    ''' upper bound, so two Nothing entries always remain. Sort puts Nothing first, so names start
    ''' at index 2, which the caller's BinarySearch &gt; 0 test depends on. Sale and purchase header
    ''' tables skip the query and get only the two empty slots. An error returns the array as built
    ''' so far.
    ''' </summary>
    Private Function FindComputedColumn(ByVal TableName As String) As Array

        Dim cmdCheck As SqlCommand = Nothing
        Dim dr As SqlDataReader

        Dim arrIsComputed(1) As String
        ReDim Preserve arrIsComputed(1)
        Dim arrReturnTemp() As Object = Nothing
        Dim strQuery As StringBuilder
        Dim RetIndex As Integer
        Try
            If (TableName.ToString.ToLower = "saleheader") Or (TableName.ToString.ToLower = "salereturnheader") _
            Or (TableName.ToString.ToLower = "saleorderheader") Or (TableName.ToString.ToLower = "salechallanheader") Or (TableName.ToString.ToLower = "salechallanreturnheader") Then
                Exit Try
            End If
            If (TableName.ToString.ToLower = "purchaseheader") Or (TableName.ToString.ToLower = "purchasereturnheader") _
            Or (TableName.ToString.ToLower = "purchaseorderheader") Or (TableName.ToString.ToLower = "purchasechallanheader") Or (TableName.ToString.ToLower = "purchasechallanreturnheader") Then
                Exit Try
            End If

            strQuery = New StringBuilder
            strQuery.Append("SELECT SC.name FROM sysobjects SO INNER JOIN syscolumns SC ON SO.id = SC.id WHERE SO.Name = '" & TableName & "' AND SC.IsComputed = 1")
            cmdCheck = New SqlCommand(strQuery.ToString(), New SqlConnection(GLOBAL_HashTable.Item(HTKey.ConnectionString).ToString))

            cmdCheck.Connection.Open()
            dr = cmdCheck.ExecuteReader
            While (dr.Read)
                For RetIndex = 0 To dr.FieldCount - 1
                    ReDim Preserve arrIsComputed(UBound(arrIsComputed) + 1)
                    arrIsComputed(UBound(arrIsComputed) - 1) = dr.GetValue(RetIndex).ToString
                Next
            End While
            Array.Sort(arrIsComputed)
            dr.Close()
            cmdCheck.Connection.Close()
            Return arrIsComputed
        Catch ex As Exception
        End Try
        Return arrIsComputed
    End Function

    ''' <summary>
    ''' Turns the fetched result tables into outbox XML; tableName(i) names rstemp.Tables(i), so
    ''' both lists must be in the same order. For each row, every non-computed column is added to
    ''' listColumnNameValue as a name and text, and the row's key condition is built. The table
    ''' name, values, condition and identity column then go to clsXmlUtility.AddXmlForUpdate.
    ''' </summary>
    Private Function CreateOutBoxXMLForDependency(ByVal tableName As List(Of String), ByVal rstemp As DataSet) As XElement

        Dim strWhere As String = ""
        Dim iRow As Integer = 0
        Dim iCol As Integer = 0
        Dim strtemp As String = ""
        Dim xelementOutbox As XElement = Nothing

        Dim ColumnValues As String = ""


        For i As Integer = 0 To tableName.Count - 1

            'Get ID Column Name
            Dim strIDColumn As String = FindIDColumn(tableName(i))

            'Get Computer Column Name

            arrIsComputed = FindComputedColumn(tableName(i))

            ' When the table has an identity column, it gives the key condition, for example
            ' GroupID = 7. Tables without one use the fixed conditions further down.
            For iRow = 0 To rstemp.Tables(i).Rows.Count - 1
                For iCol = 0 To rstemp.Tables(i).Columns.Count - 1
                    ' A real name can never be found at index 0, because FindComputedColumn keeps
                    ' two Nothing entries at the front, so > 0 catches every computed column.
                    If Array.BinarySearch(arrIsComputed, rstemp.Tables(i).Columns(iCol).Caption) > 0 Then

                        'DO NOTHING
                    Else

                        If rstemp.Tables(i).Columns(iCol).Caption = strIDColumn Then
                            ColumnValues = strIDColumn & " = " & rstemp.Tables(i).Rows(iRow)(rstemp.Tables(i).Columns(iCol).Caption).ToString
                        End If

                        strtemp = rstemp.Tables(i).Rows(iRow)(iCol).ToString
                        ' Dates are written as MM/dd/yyyy HH:mm, dropping seconds. Other values
                        ' use ToString, so DBNull becomes an empty string.
                        If rstemp.Tables(i).Columns(iCol).DataType Is GetType(DateTime) Then
                            strtemp = Format(rstemp.Tables(i).Rows(iRow)(iCol), "MM/dd/yyyy HH:mm")
                        End If

                        'This Is For Insert Only ######Need TO Change For Update
                        listColumnNameValue.Add(New ColumnNameValue(rstemp.Tables(i).Columns(iCol).Caption.ToString(), strtemp))

                    End If
                Next


                ' Fallback key conditions for tables without an identity column, built from their
                ' own key columns; string keys are quoted and numeric ones are not. A table
                ' missing from this list is sent with an empty condition.
                If ColumnValues = "" And tableName(i) = "ProductMaster" Then
                    ColumnValues = "ProductID = '" & rstemp.Tables(i).Rows(iRow)("ProductID").ToString & "'"
                ElseIf ColumnValues = "" And tableName(i) = "OptionChild" Then
                    ColumnValues = "OptionID = " & rstemp.Tables(i).Rows(iRow)("OptionID").ToString & " And OptionTypeId = " & rstemp.Tables(i).Rows(iRow)("OptionTypeID").ToString
                ElseIf ColumnValues = "" And tableName(i) = "DesignationMaster" Then
                    ColumnValues = "DesignationID = " & rstemp.Tables(i).Rows(iRow)("DesignationID").ToString

                ElseIf ColumnValues = "" And tableName(i) = "DesignationChild" Then
                    ColumnValues = "SerialNumber = " & rstemp.Tables(i).Rows(iRow)("SerialNumber").ToString

                ElseIf ColumnValues = "" And tableName(i) = "LayoutChild" Then
                    ColumnValues = "LayoutID = " & rstemp.Tables(i).Rows(iRow)("LayoutID").ToString & " And Position= " & rstemp.Tables(i).Rows(iRow)("Position").ToString & " And TableName= '" & rstemp.Tables(i).Rows(iRow)("TableName").ToString & "'"

                ElseIf ColumnValues = "" And tableName(i) = "DataSendChild" Then
                    ColumnValues = "DataSendID = " & rstemp.Tables(i).Rows(iRow)("DataSendID").ToString & " And DataID = " & rstemp.Tables(i).Rows(iRow)("DataID").ToString & " And LocationID = '" & rstemp.Tables(i).Rows(iRow)("LocationID").ToString & "'"

                ElseIf ColumnValues = "" And tableName(i) = "CustomerFeedback" Then
                    ColumnValues = "FeedbackID = " & rstemp.Tables(i).Rows(iRow)("FeedbackID").ToString

                ElseIf ColumnValues = "" And tableName(i) = "CustomerMaster" Then
                    ColumnValues = "CustomerID = '" & rstemp.Tables(i).Rows(iRow)("CustomerID").ToString & "'"

                ElseIf ColumnValues = "" And tableName(i) = "ReservationHeader" Then
                    ColumnValues = "SerialNumber = '" & rstemp.Tables(i).Rows(iRow)("SerialNumber").ToString & "'"

                ElseIf ColumnValues = "" And tableName(i) = "ImportExportHeader" Then
                    ColumnValues = "MapID = " & rstemp.Tables(i).Rows(iRow)("MapID").ToString & ""

                ElseIf ColumnValues = "" And tableName(i) = "ImportExportDetail" Then
                    ColumnValues = "MapID = " & rstemp.Tables(i).Rows(iRow)("MapID").ToString & ""

                ElseIf ColumnValues = "" And tableName(i) = "AutoImportExport" Then
                    ColumnValues = "MapID = " & rstemp.Tables(i).Rows(iRow)("MapID").ToString & ""

                ElseIf ColumnValues = "" And tableName(i) = "CRMPointRedeemData" Then
                    ColumnValues = "SerialNumber = '" & rstemp.Tables(i).Rows(iRow)("SerialNumber").ToString & "'"
                ElseIf ColumnValues = "" And tableName(i) = "CustomerPointRedeem" Then
                    ColumnValues = "RedeemID = '" & rstemp.Tables(i).Rows(iRow)("RedeemID").ToString & "'"
                ElseIf ColumnValues = "" And tableName(i) = "JobMaster" Then
                    ColumnValues = "JobID = '" & rstemp.Tables(i).Rows(iRow)("JobID").ToString & "'"
                ElseIf ColumnValues = "" And tableName(i) = "ServiceModeMaster" Then
                    ColumnValues = "ServiceModeID = " & rstemp.Tables(i).Rows(iRow)("ServiceModeID").ToString & ""
                ElseIf ColumnValues = "" And tableName(i) = "DayMaster" Then
                    ColumnValues = "dayID = '" & rstemp.Tables(i).Rows(iRow)("dayID").ToString & "' and Locationid=" & rstemp.Tables(i).Rows(iRow)("LocationID")

                End If

                clsXmlUtility.AddXmlForUpdate(xelementOutbox, tableName(i), listColumnNameValue, ColumnValues, strIDColumn, False)
                ' Reset so the next row does not reuse this row's condition.
                ColumnValues = ""
            Next

        Next
        Return xelementOutbox
    End Function

    ''' <summary>
    ''' Recursively follows the foreign keys declared on TableName and records in dtDependancy a
    ''' SELECT for each referenced table, joined back through the chain to the main table and
    ''' filtered by strWhere. References back to the main, head or current table are skipped, as are
    ''' those to formatmaster, datatypemaster, sessionmaster and yesnomaster, and StationMaster when
    ''' reached from BarcodePrinterMaster. Returns True when at least one reference was followed.
    ''' </summary>
    Private Function FindDependancyDataNew(ByVal TableName As String, ByVal MainTableName As String, ByVal HeadTableName As String, ByVal strJoin As String, ByVal strWhere As String, Optional ByVal ColumnName As String = "", Optional ByVal ReferenceColumn As String = "", Optional ByVal iSerial As Integer = 10, Optional ByVal TransTable As String = "") As Boolean
        Dim rsFindDependancyData As New DataSet
        Dim strQuery As String = ""
        Dim strJoin1 As String = ""
        Dim rows() As DataRow
        Dim rows1() As DataRow
        Dim iSerial1 As Integer = 0
        Dim Retvalue As Boolean = False

        ' TransTable defaults to the head table and is passed unchanged down the recursion.
        If TransTable = "" Then TransTable = HeadTableName

        ' Lists each foreign-key column of TableName with the table and column it points to, taken
        ' from sys.foreign_keys and sys.foreign_key_columns.
        strQuery = "SELECT " & _
                       "f.name AS ForeignKey," & _
                       "OBJECT_NAME(f.parent_object_id) AS TableName," & _
                       "COL_NAME(fc.parent_object_id, fc.parent_column_id) AS ColumnName, " & _
                       "OBJECT_NAME (f.referenced_object_id) AS ReferenceTableName, " & _
                       "COL_NAME(fc.referenced_object_id, fc.referenced_column_id) AS ReferenceColumnName " & _
                   "FROM " & _
                       "sys.foreign_keys AS f " & _
                       "INNER JOIN sys.foreign_key_columns AS fc ON f.OBJECT_ID = fc.constraint_object_id " & _
                   "where OBJECT_NAME(f.parent_object_id)='" & TableName & "'"

        rsFindDependancyData = clsDataAccess.ExecuteDataSet(GLOBAL_HashTable(HTKey.ConnectionString).ToString, strQuery)

        Dim drReferenceTables As DataTable = rsFindDependancyData.Tables(0)
        If drReferenceTables.Rows.Count > 0 Then

            For iReferenceTables As Integer = 0 To drReferenceTables.Rows.Count - 1
                If drReferenceTables.Rows(iReferenceTables)("ReferenceTableName").ToString.ToLower = HeadTableName.ToLower Then
                    Continue For
                ElseIf drReferenceTables.Rows(iReferenceTables)("ReferenceTableName").ToString.ToLower = MainTableName.ToLower Then
                    Continue For
                ElseIf drReferenceTables.Rows(iReferenceTables)("ReferenceTableName").ToString.ToLower = TableName.ToLower Then
                    Continue For
                ElseIf drReferenceTables.Rows(iReferenceTables)("ReferenceTableName").ToString.ToLower = "formatmaster" Then
                    Continue For
                ElseIf drReferenceTables.Rows(iReferenceTables)("ReferenceTableName").ToString.ToLower = "datatypemaster" Then
                    Continue For
                ElseIf drReferenceTables.Rows(iReferenceTables)("ReferenceTableName").ToString.ToLower = "sessionmaster" Then
                    Continue For
                ElseIf drReferenceTables.Rows(iReferenceTables)("ReferenceTableName").ToString.ToLower = "yesnomaster" Then
                    Continue For
                ElseIf TableName.ToLower = "barcodeprintermaster" And drReferenceTables.Rows(iReferenceTables)("ReferenceTableName").ToString.ToLower = "stationmaster" Then
                    Continue For
                End If
                Retvalue = True
                ' Extends the join chain by one hop. If A.c references B.k, the text becomes
                ' "<previous> INNER JOIN B ON B.k = A.c", so B is reached from the main table
                ' through every table before it.
                strJoin1 = strJoin & " INNER JOIN " & drReferenceTables.Rows(iReferenceTables)("ReferenceTableName").ToString & " ON " & drReferenceTables.Rows(iReferenceTables)("ReferenceTableName").ToString & "." & drReferenceTables.Rows(iReferenceTables)("ReferenceColumnName").ToString & " = " & drReferenceTables.Rows(iReferenceTables)("TableName").ToString & "." & drReferenceTables.Rows(iReferenceTables)("ColumnName").ToString
                ' The recursion gets a Serial one lower than this level. Whichever branch runs
                ' afterwards, iSerial1 is back at iSerial, so this level's row keeps its own
                ' Serial. Starting from 10, direct references get 10, their references 9, and so
                ' on.
                iSerial1 = iSerial
                iSerial1 -= 1
                ' The recursion runs before this level's row is added, so deeper tables enter
                ' dtDependancy first.
                If FindDependancyDataNew(drReferenceTables.Rows(iReferenceTables)("ReferenceTableName"), MainTableName, HeadTableName, strJoin1, strWhere, drReferenceTables.Rows(iReferenceTables)("ColumnName"), drReferenceTables.Rows(iReferenceTables)("ReferenceColumnName"), iSerial1, TransTable) = False Then
                    iSerial1 += 1
                Else
                    iSerial1 = iSerial
                End If

                ' For example, main table A referencing B gives "Select DISTINCT B.* FROM A INNER
                ' JOIN B ON B.k = A.c where <strWhere>".
                strQuery = "Select DISTINCT " & drReferenceTables.Rows(iReferenceTables)("ReferenceTableName").ToString & ".* FROM " & strJoin1 & " where " & strWhere
                ' No row is added when one already exists for the same table, main table,
                ' reference column, join column and TransTable, so reaching the same reference
                ' twice adds it only once.
                rows = dtDependancy.Select("TableName = '" & rsFindDependancyData.Tables(0).Rows(iReferenceTables)("ReferenceTableName") & "' AND HeaderTableName = '" & MainTableName & "' AND ReferenceColumn = '" & rsFindDependancyData.Tables(0).Rows(iReferenceTables)("ColumnName").ToString & "' AND JoinColumn = '" & ColumnName & "' AND TransTable = '" & TransTable & "'")
                If rows.Length = 0 Then
                    ' If the table already appears through another path, that row's Serial is
                    ' reused. All its queries then share one Serial and stay together in
                    ' GetRemoteDependency's sort.
                    rows = dtDependancy.Select("TableName = '" & rsFindDependancyData.Tables(0).Rows(iReferenceTables)("ReferenceTableName") & "'")

                    If rows.Length > 0 Then
                        Dim dt As DataTable = rows.CopyToDataTable()
                        If Not dt Is Nothing Then
                            If dt.Rows.Count > 0 Then
                                iSerial1 = dt.Rows(0)("Serial")
                            End If
                        End If
                    End If
                    Dim nrow As DataRow = dtDependancy.NewRow()

                    nrow("Serial") = iSerial1

                    nrow("TableName") = rsFindDependancyData.Tables(0).Rows(iReferenceTables)("ReferenceTableName").ToString
                    nrow("HeaderTableName") = MainTableName
                    nrow("Query") = strQuery
                    nrow("ReferenceColumn") = rsFindDependancyData.Tables(0).Rows(iReferenceTables)("ColumnName").ToString
                    nrow("JoinColumn") = ColumnName
                    nrow("TransTable") = TransTable

                    dtDependancy.Rows.Add(nrow)
                End If

            Next
        End If
        drReferenceTables = Nothing

        Return Retvalue

    End Function

#End Region

End Module
