' Builds the cash-desk shift reports as Crystal Reports documents. GetReports offers the cashier a
' menu of entries filtered by their rights, each tagged with one of the Id constants.
' GetReportAttributeTypes supplies the input fields that some entries need, and GetReportDocument
' and GetReportEMail route on the same Id to a builder. Each builder closes and disposes the
' document and data set from its previous call, creates fresh ones and binds them, then localizes
' the labels and fills the tables from the global sale, data and report objects. The instance is a
' lazily created singleton, so every caller shares these cached documents.
Imports System.Drawing
Imports CrystalDecisions.CrystalReports.Engine
Imports GBasic.GGBasic
Imports GCashDeskService.HelperModule
Imports GDriverFactory.GDriverFactory
Imports Skidata.CashDeskServices
Imports Skidata.Internationalization

''' <summary>
''' Each document a builder returns is kept in a field. It is closed and disposed only when the same
''' builder runs again, so a returned document stays usable until the next request for that report.
''' </summary>
Public Class GReportService
    Inherits ReportService

#Region "Subclasses"
    ''' <summary>
    ''' Keys for GetRight; each value is checked against one cashier permission string.
    ''' FreeProductsReport gates both the plain and the detailed free-products entries. The invoice
    ''' entry has no value here because GetReports gates it on the login mode instead.
    ''' </summary>
    Private Enum ReportFunctionEnum
        ShiftReport
        SalesReport
        B2BSalesReport
        PaymentsReport
        PaymentsOnCreditReport
        CancellationsReport
        FreeProductsReport
        LogFileReport
        DefectsReport
        RecycledDataCarriersReport
        AttributeReport
    End Enum
    ''' <summary>
    ''' Outcome of GetInvoiceTransaction. None is returned only when no shift is given.
    ''' GetInvoiceReport turns IncorrectCardNumber and SaleNotFound into an error document, while
    ''' GetReportEMail returns Nothing for every value other than Success.
    ''' </summary>
    Private Enum InvoiceTransactionResultEnum
        None
        Success
        IncorrectCardNumber
        SaleNotFound
    End Enum
    ''' <summary>
    ''' Message numbers passed to FindMessage within _cLocalizationDomain. The members carry no
    ''' explicit values, so each one's number is its position counted from zero. Inserting or
    ''' reordering members would shift every later number and make labels resolve to different
    ''' messages.
    ''' </summary>
    Private Enum LocalizationEnum
        Shift
        Sales
        B2BCustomerSales
        Payments
        PaymentsOnCredit
        Cancellations
        FreeProducts
        LogFile
        Defects
        RecycledDataCarriers
        Identification
        CashDesk
        SaleProfile
        Cashier
        ShiftColumn
        StartDate
        EndDate
        PrintedTickets
        CancelledTickets
        FreeTickets
        QuantityColumn
        DifferenceColumn
        CurrencyAmountColumn
        AmountColumn
        Subtotal
        GrandTotal
        Turnover
        DateHourColumn
        MainCurrency
        OtherCurrencies
        ProductColumn
        AdditionalAttributeColumn
        PriceCategoryColumn
        FirstTicketNumber
        NumberColumn
        OperationType
        OperationDate
        PrintedColumn
        AdditionalAttribute
        UnitPrice
        PaymentTypeColumn
        PPrinterLabel
        PUserLabel
        B2CCustomerColumn
        ProductionColumn
        HourColumn
        ShiftReportTitle
        SalesReportTitle
        CancellationsReportTitle
        FreeProductsReportTitle
        PaymentsReportTitle
        LogFileReportTitle
        TotalQuantity
        QuantityOfTransactions
        RecycledDataCarriersReportTitle
        KeycardNumberColumn
        KeycardRecycledDateColumn
        AnomaliesReportTitle
        ProductLabelColumn
        OperationInternalRefColumn
        TicketNumberColumn
        ErrorLabelColumn
        SourceColumn
        PrinterColumn
        B2BCustomersSalesReportTitle
        B2BCustomersPaymentsOnCreditReportTitle
        VoucherNumber
        TotalVoucher
        OnCredit
        Cash
        TotalSale
        TotalB2B
        GrandTotalOnCredit
        GrandTotalCash
        NumberOfVoucherColumn
        B2BCustomer
        PriceCategory
        B2BCustomerColumn
        FreeProductsDetailed
        FreeProductsDetailedReportTitle
        FirstTransaction
        LastTransaction
        SaleText
        OrderText
        ValidityDateColumn
        Deposit
        AttributeReport
        AttributeReportTitle
        InvoiceReport
        CardSerialNumber
        ClientName
        SaleNotFound
        IncorrectCardNumber
    End Enum
    ''' <summary>
    ''' Holds one row of the joined SOperation and SSaleMoreInfo query in GetAttributeReport. The
    ''' field names Fill reads must match that query's column aliases exactly.
    ''' </summary>
    Private Class AttributeReportValue
        Public CompanyCode As New GBasic.GBString
        Public Ticket As New GBasic.GBString
        Public PriceGroupCode As New GBasic.GBString
        Public Label As New GBasic.GBString
        Public Quantity As New GBasic.GBDouble
        Public UnitPrice As New GBasic.GBDouble
        Public Amount As New GBasic.GBDouble
        Public MoreInfoCode As New GBasic.GBString
        Public MoreInfoValue As New GBasic.GBString
        ''' <summary>
        ''' Converts the recordset's current row through each wrapper's SQLToVB. It reads the row
        ''' but never moves the cursor, so the calling loop must call MoveNext itself or it would
        ''' keep reading the same row.
        ''' </summary>
        Public Sub Fill(ByVal res As DAO.Recordset)
            CompanyCode.SQLToVB(res.Fields("CompanyCode").Value)
            Ticket.SQLToVB(res.Fields("Ticket").Value)
            PriceGroupCode.SQLToVB(res.Fields("PriceGroupCode").Value)
            Label.SQLToVB(res.Fields("Label").Value)
            Quantity.SQLToVB(res.Fields("Quantity").Value)
            UnitPrice.SQLToVB(res.Fields("UnitPrice").Value)
            Amount.SQLToVB(res.Fields("Amount").Value)
            MoreInfoCode.SQLToVB(res.Fields("MoreInfoCode").Value)
            MoreInfoValue.SQLToVB(res.Fields("MoreInfoValue").Value)
        End Sub
    End Class
#End Region
#Region "Attributes"
    ''' <summary>
    ''' Message domain used for every FindMessage lookup in this class; the LocalizationEnum numbers
    ''' are only meaningful within it.
    ''' </summary>
    Private Const _cLocalizationDomain As Integer = 33

    ''' <summary>
    ''' Ids given to the menu entries in GetReports and compared against report.Id in
    ''' GetReportAttributeTypes, GetReportDocument and GetReportEMail. All the Ids must stay
    ''' distinct. A value changed here changes all of those places together, because they all refer
    ''' to these constants.
    ''' </summary>
    Private Const _cShiftId As String = "DummyShiftId"
    Private Const _cSalesId As String = "DummySalesId"
    Private Const _cB2BSalesId As String = "DummyB2BCustomerSalesId"
    Private Const _cPaymentsId As String = "DummyPaymentsId"
    Private Const _cPaymentsOnCreditId As String = "DummyPaymentsOnCreditId"
    Private Const _cCancellationId As String = "DummyCancellationsId"
    Private Const _cFreeProductsId As String = "DummyFreeProductsId"
    Private Const _cFreeProductsDetailedId As String = "DummyFreeProductsDetailedId"
    Private Const _cLogFileId As String = "DummyLogFileId"
    Private Const _cDefectsId As String = "DummyDefectsId"
    Private Const _cRecycledCardsId As String = "DummyRecycledCardsId"
    Private Const _cAttributeReport As String = "DummyAttributeReportId"
    Private Const _cInvoiceReport As String = "DummyInvoiceReportId"

    ''' <summary>
    ''' Backing field for MyInstance; it stays Nothing until the first access creates the only
    ''' instance.
    ''' </summary>
    Private Shared _myInstance As GReportService

    ''' <summary>
    ''' Each report has a data set and document pair that outlives the call that built it. The
    ''' matching builder disposes the old pair and replaces both on every call, so only the latest
    ''' document for each report is alive.
    ''' </summary>
    Private _shiftDataSet As ShiftDataSet = Nothing
    Private _shiftReport As ShiftReport = Nothing
    Private _salesDataSet As SalesDataSet = Nothing
    Private _salesReport As SalesReport = Nothing
    Private _cancellationsDataSet As CancellationsDataSet = Nothing
    Private _cancellationsReport As CancellationsReport = Nothing
    Private _freeProductsDataSet As FreeProductsDataSet = Nothing
    Private _freeProductsReport As FreeProductsReport = Nothing
    ''' <summary>
    ''' The plain and detailed free-products layouts share _freeProductsDataSet, so building either
    ''' one replaces the data the other was bound to.
    ''' </summary>
    Private _detailedFreeProductsReport As DetailedFreeProductsReport = Nothing
    Private _paymentsDataSet As PaymentsDataSet = Nothing
    Private _paymentsReport As PaymentsReport = Nothing
    Private _b2bCustomersSalesDataSet As B2BSalesDataSet = Nothing
    Private _b2bCustomersSalesReport As B2BSalesReport = Nothing
    Private _b2bCustomersPaymentsOnCreditDataSet As B2BPaymentsOnCreditDataSet = Nothing
    Private _b2bCustomersPaymentsOnCreditReport As B2BPaymentsOnCreditReport = Nothing
    Private _shiftLogFileDataSet As LogFileDataSet = Nothing
    ''' <summary>
    ''' A single data set bound to both the ProductAttribute and PaymentAttribute subreports of the
    ''' log file report. GetShiftLogFileReport fills it from both sale and payment extra info.
    ''' </summary>
    Private _transactionAdditionalDataSet As CashDeskDataSet = Nothing
    Private _shiftLogFileReport As LogFileReport = Nothing
    Private _recycledKeycardsDataSet As RecycledKeycardDataSet = Nothing
    Private _recycledKeycardsReport As RecycledKeycardReport = Nothing
    Private _anomaliesDataSet As AnomaliesDataSet = Nothing
    Private _anomaliesReport As AnomaliesReport = Nothing
    ''' <summary>
    ''' Cache of info list item codes to labels used by GetAttributeReport. It is built on the first
    ''' successful lookup and never rebuilt. If any step of the lookup fails it stays Nothing, so
    ''' the next call tries again.
    ''' </summary>
    Private moreInfoList As Dictionary(Of String, String) = Nothing
    Private _attributeDataSet As AttributeDataSet = Nothing
    Private _attributeReport As AttributeReport = Nothing
    ''' <summary>
    ''' The last error document built by GetErrorReport; it is disposed when the next one is made.
    ''' </summary>
    Private _errorReport As Error_rpt = Nothing

#Region "Report menu icons"
    ''' <summary>
    ''' Shared menu icons loaded when the class is first used, scaled to ObjectImagesSize. The four
    ''' icons declared without a value are two-layer icons, and the constructor builds them.
    ''' </summary>
    Private Shared _imageShift As Bitmap = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Objects.Shift", ObjectImagesSize)
    Private Shared _imageSale As Bitmap = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Objects.Product", ObjectImagesSize)
    Private Shared _imageB2BCustomerSale As Bitmap = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Objects.B2BCustomer-Product", ObjectImagesSize)
    Private Shared _imagePayment As Bitmap = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Objects.Payment", ObjectImagesSize)
    Private Shared _imagePaymentOnCredit As Bitmap = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Objects.B2BCustomer-Payment", ObjectImagesSize)
    Private Shared _imageFreeProducts As Bitmap = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Actions.Keycard-View", ObjectImagesSize)
    Private Shared _imageLogFile As Bitmap = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Objects.Shift-History", ObjectImagesSize)
    ''' <summary>
    ''' Filled by the constructor through CombineIcon. Each stays Nothing if the base resource
    ''' cannot be found, and the menu entry then has no image.
    ''' </summary>
    Private Shared _imageCancellation As Bitmap
    Private Shared _imageDefects As Bitmap
    Private Shared _imageRecycledCards As Bitmap
    Private Shared _ImageAttributeReport As Bitmap

    Private Shared _ImageInvoiceReport As Bitmap = SkiData.Resources.ResourceAccessorNew.MyInstance.GetBitmap("SkiData.Resources.Objects.Invoice", ObjectImagesSize)
#End Region
#End Region
#Region "Constructor"
    ''' <summary>
    ''' The constructor is private, so the only instance comes from MyInstance. It builds the
    ''' combined icons into Shared fields, so they are ready as soon as that instance exists and
    ''' before GetReports runs.
    ''' </summary>
    Private Sub New()
        _imageCancellation = CombineIcon("SkiData.Resources.Objects.Product", "SkiData.Resources.Actions.Delete")
        _imageDefects = CombineIcon("SkiData.Resources.Objects.Ticket", "SkiData.Resources.Status.Damaged")
        _imageRecycledCards = CombineIcon("SkiData.Resources.Objects.DataCarrier", "SkiData.Resources.Actions.Recycle")
        _ImageAttributeReport = CombineIcon("SkiData.Resources.Objects.Product", "SkiData.Resources.Objects.Attribute")
    End Sub
#End Region
#Region "Instance"
    ''' <summary>
    ''' The instance is created on first access, and every later call reuses it together with its
    ''' cached report documents.
    ''' </summary>
    Public Shared ReadOnly Property MyInstance() As GReportService
        Get
            If ReferenceEquals(_myInstance, Nothing) Then _myInstance = New GReportService
            Return _myInstance
        End Get
    End Property
#End Region
#Region "Methods"
#Region "Helpers"
    ''' <summary>
    ''' Looks up a localized text by its enum number within the class domain.
    ''' </summary>
    Private Shared Function FindMessage(ByVal localizationNumber As LocalizationEnum) As String
        Return GGlobal.MyGMessage.FindMessage(_cLocalizationDomain, localizationNumber)
    End Function
    ''' <summary>
    ''' Decides whether a menu entry is shown. It returns False when there is no login, when the
    ''' user id does not resolve to a cashier, or for any function with no case. Otherwise the
    ''' result is the cashier's Allow answer for that function's permission string.
    ''' </summary>
    Private Shared Function GetRight(ByVal login As LoginView, ByVal reportFunction As ReportFunctionEnum) As Boolean
        If login Is Nothing Then Return False
        Dim cashier As GData.GCashier = HelperModule.GetGCashier(login.UserId)
        If cashier Is Nothing Then Return False
        ' The company is looked up for every call but is only used by the attribute report case.
        Dim company As GData.GCompany = HelperModule.GetGCompany(login.CompanyId)
        Select Case reportFunction
            Case ReportFunctionEnum.ShiftReport
                Return cashier.Allow("SSRCashState")
            Case ReportFunctionEnum.SalesReport
                Return cashier.Allow("SSRSaleBook")
            Case ReportFunctionEnum.B2BSalesReport
                Return cashier.Allow("SSRTermBook")
            Case ReportFunctionEnum.PaymentsReport
                Return cashier.Allow("SSRPaymentList")
            Case ReportFunctionEnum.PaymentsOnCreditReport
                Return cashier.Allow("SSRTermList")
            Case ReportFunctionEnum.CancellationsReport
                Return cashier.Allow("SSRCancelBook")
            Case ReportFunctionEnum.FreeProductsReport
                Return cashier.Allow("SSRFreeBook")
            Case ReportFunctionEnum.LogFileReport
                Return cashier.Allow("SSRHistoryBook")
            Case ReportFunctionEnum.DefectsReport
                Return cashier.Allow("SSRDefects")
            Case ReportFunctionEnum.RecycledDataCarriersReport
                Return cashier.Allow("SSRRecycledDataCarriers")
            Case ReportFunctionEnum.AttributeReport
                ' The attribute report also needs the login's company to exist and to have a
                ' non-empty AddReportInfo_Code. GetAttributeReport filters its query on that code
                ' and reads it without checking.
                If company Is Nothing Then Return False
                If String.IsNullOrEmpty(company.AddReportInfo_Code.Value) Then Return False
                Return cashier.Allow("SSRAttribute")
        End Select
        ' Reached only for enum values without a case; such a function is never granted.
        Return False
    End Function
#End Region
#Region "Overrides"
    ''' <summary>
    ''' Builds the menu entries in a fixed order: shift, sales, B2B sales, payments, payments on
    ''' credit, cancellations, free products (two entries), log file, defects, recycled cards,
    ''' attribute and invoice. Each entry appears only if its check passes, and the result may be an
    ''' empty array.
    ''' </summary>
    Public Overrides Function GetReports(ByVal login As LoginView, _
                                         ByVal shift As ShiftView, _
                                         ByVal reportType As Skidata.Services.ReportTypeEnum) As Skidata.Services.ReportView()
        Dim reports As New List(Of Skidata.Services.ReportView)

        ' With no shift, or with a report type other than A3 or A4, the method returns Nothing
        ' rather than an empty array, so callers must handle both.
        If (shift Is Nothing) Or (reportType <> Skidata.Services.ReportTypeEnum.A3Report And reportType <> Skidata.Services.ReportTypeEnum.A4Report) Then Return Nothing
        ' Every block follows the same pattern: a permission check, then an entry with its Id, a
        ' localized caption and an icon placed on the left and top borders.
        If GetRight(login, ReportFunctionEnum.ShiftReport) Then
            Dim report As New Skidata.Services.ReportView(_cShiftId, FindMessage(LocalizationEnum.Shift))
            report.Image = _imageShift
            report.ImagePlacement = Skidata.Services.ImagePlacementEnum.OnLeftTopBorders
            reports.Add(report)
        End If
        If GetRight(login, ReportFunctionEnum.SalesReport) Then
            Dim report As New Skidata.Services.ReportView(_cSalesId, FindMessage(LocalizationEnum.Sales))
            report.Image = _imageSale
            report.ImagePlacement = Skidata.Services.ImagePlacementEnum.OnLeftTopBorders
            reports.Add(report)
        End If
        If GetRight(login, ReportFunctionEnum.B2BSalesReport) Then
            Dim report As New Skidata.Services.ReportView(_cB2BSalesId, FindMessage(LocalizationEnum.B2BCustomerSales))
            report.Image = _imageB2BCustomerSale
            report.ImagePlacement = Skidata.Services.ImagePlacementEnum.OnLeftTopBorders
            reports.Add(report)
        End If
        If GetRight(login, ReportFunctionEnum.PaymentsReport) Then
            Dim report As New Skidata.Services.ReportView(_cPaymentsId, FindMessage(LocalizationEnum.Payments))
            report.Image = _imagePayment
            report.ImagePlacement = Skidata.Services.ImagePlacementEnum.OnLeftTopBorders
            reports.Add(report)
        End If
        If GetRight(login, ReportFunctionEnum.PaymentsOnCreditReport) Then
            Dim report As New Skidata.Services.ReportView(_cPaymentsOnCreditId, FindMessage(LocalizationEnum.PaymentsOnCredit))
            report.Image = _imagePaymentOnCredit
            report.ImagePlacement = Skidata.Services.ImagePlacementEnum.OnLeftTopBorders
            reports.Add(report)
        End If
        If GetRight(login, ReportFunctionEnum.CancellationsReport) Then
            Dim report As New Skidata.Services.ReportView(_cCancellationId, FindMessage(LocalizationEnum.Cancellations))
            report.Image = _imageCancellation
            report.ImagePlacement = Skidata.Services.ImagePlacementEnum.OnLeftTopBorders
            reports.Add(report)
        End If
        ' One permission adds two entries, the summary and the detailed free products report. Both
        ' use the same icon and are told apart only by their Id.
        If GetRight(login, ReportFunctionEnum.FreeProductsReport) Then
            Dim report As New Skidata.Services.ReportView(_cFreeProductsId, FindMessage(LocalizationEnum.FreeProducts))
            report.Image = _imageFreeProducts
            report.ImagePlacement = Skidata.Services.ImagePlacementEnum.OnLeftTopBorders
            reports.Add(report)

            report = New Skidata.Services.ReportView(_cFreeProductsDetailedId, FindMessage(LocalizationEnum.FreeProductsDetailed))
            report.Image = _imageFreeProducts
            report.ImagePlacement = Skidata.Services.ImagePlacementEnum.OnLeftTopBorders
            reports.Add(report)
        End If
        If GetRight(login, ReportFunctionEnum.LogFileReport) Then
            Dim report As New Skidata.Services.ReportView(_cLogFileId, FindMessage(LocalizationEnum.LogFile))
            report.Image = _imageLogFile
            report.ImagePlacement = Skidata.Services.ImagePlacementEnum.OnLeftTopBorders
            reports.Add(report)
        End If
        If GetRight(login, ReportFunctionEnum.DefectsReport) Then
            Dim report As New Skidata.Services.ReportView(_cDefectsId, FindMessage(LocalizationEnum.Defects))
            report.Image = _imageDefects
            report.ImagePlacement = Skidata.Services.ImagePlacementEnum.OnLeftTopBorders
            reports.Add(report)
        End If
        If GetRight(login, ReportFunctionEnum.RecycledDataCarriersReport) Then
            Dim report As New Skidata.Services.ReportView(_cRecycledCardsId, FindMessage(LocalizationEnum.RecycledDataCarriers))
            report.Image = _imageRecycledCards
            report.ImagePlacement = Skidata.Services.ImagePlacementEnum.OnLeftTopBorders
            reports.Add(report)
        End If
        If GetRight(login, ReportFunctionEnum.AttributeReport) Then
            Dim report As New Skidata.Services.ReportView(_cAttributeReport, FindMessage(LocalizationEnum.AttributeReport))
            report.Image = _ImageAttributeReport
            report.ImagePlacement = Skidata.Services.ImagePlacementEnum.OnLeftTopBorders
            reports.Add(report)
        End If

        ' The invoice entry is not permission-gated. It appears only for single-screen cash-desk
        ' logins.
        If login.LoginMode = LoginModeEnum.SingleScreenCashDesk Then
            Dim report As New Skidata.Services.ReportView(_cInvoiceReport, FindMessage(LocalizationEnum.InvoiceReport))
            report.Image = _ImageInvoiceReport
            report.ImagePlacement = Skidata.Services.ImagePlacementEnum.OnLeftTopBorders
            reports.Add(report)
        End If

        Return reports.ToArray
    End Function
    ''' <summary>
    ''' Layers two resources into one icon: the first name at 48x48, centered, and the second at
    ''' 32x32, in the bottom-right corner. The first name is tried in the general resource accessor
    ''' and then in the cash-desk one; the second name is tried only in the general one. Returns
    ''' Nothing when the first resource cannot be found in either.
    ''' </summary>
    Private Function CombineIcon(ByVal bitmapName1 As String, ByVal bitmapName2 As String) As Bitmap
        Dim result As Bitmap = Nothing
        Dim newStream As IO.Stream = Nothing
        Dim actionIconStream As IO.Stream = SkiData.Resources.ResourceAccessorNew.MyInstance.GetResourceStream(bitmapName1)
        If actionIconStream Is Nothing Then actionIconStream = SkiData.Resources.CashDeskServices.ResourceAccessor.MyInstance.GetResourceStream(bitmapName1)
        If actionIconStream IsNot Nothing Then
            Using actionIconStream
                Using objectIconStream As IO.Stream = SkiData.Resources.ResourceAccessorNew.MyInstance.GetResourceStream(bitmapName2)
                    ' The combined result is a new stream. Both source streams are disposed by the
                    ' Using blocks as soon as it exists.
                    newStream = SkiData.Resources.IconGenerator.CombineIcons(actionIconStream, SkiData.Resources.StartSize.Size48x48, ContentAlignment.MiddleCenter, objectIconStream, SkiData.Resources.StartSize.Size32x32, ContentAlignment.BottomRight)
                End Using
            End Using
        End If

        ' Conversion happens only when CombineIcons produced a stream. The Using block disposes
        ' that stream after the bitmap has been copied out.
        If Not ReferenceEquals(newStream, Nothing) Then
            Using newStream
                ' The stream is rewound before the Icon constructor reads it, so reading starts
                ' from the first byte of the combined data.
                newStream.Position = 0
                Using icon As Icon = New Icon(newStream, ObjectImagesSize)
                    result = icon.ToBitmap
                End Using
                newStream.Close()
            End Using
        End If

        Return result
    End Function
    ''' <summary>
    ''' Only the log file and invoice entries get their own input fields; every other Id is passed
    ''' to the base class.
    ''' </summary>
    Public Overrides Function GetReportAttributeTypes(ByVal login As LoginView, _
                                                      ByVal shift As ShiftView, _
                                                      ByVal report As Skidata.Services.ReportView) As Skidata.Services.AttributeTypeView()

        ' For the log file report, there are two required fields for the first and last
        ' transaction number, and the first defaults to "1". The last defaults to one less than
        ' the last operation's transaction code: for example, code 42 gives "41". If no last
        ' operation is found, the last field has no default.
        If report.Id = _cLogFileId Then
            Dim firstTransactionAttributeType As New Skidata.Services.StringAttributeTypeView
            firstTransactionAttributeType.StringRepresentation = FindMessage(LocalizationEnum.FirstTransaction)
            firstTransactionAttributeType.MinLength = 1
            firstTransactionAttributeType.DefaultValue = "1"

            Dim lastTransactionAttributeType As New Skidata.Services.StringAttributeTypeView
            lastTransactionAttributeType.StringRepresentation = FindMessage(LocalizationEnum.LastTransaction)
            lastTransactionAttributeType.MinLength = 1

            Dim lastOperation As New GSale.GSOperation
            If GGlobal.MyGSale.FindLastOperation(lastOperation) Then
                lastTransactionAttributeType.DefaultValue = (lastOperation.TransactionCode - 1).ToString
            End If

            Return (New List(Of Skidata.Services.AttributeTypeView) From {firstTransactionAttributeType, lastTransactionAttributeType}).ToArray
        ElseIf report.Id = _cInvoiceReport Then
            Dim firstTransactionAttributeType As New Skidata.Services.StringAttributeTypeView()
            firstTransactionAttributeType.StringRepresentation = FindMessage(LocalizationEnum.FirstTransaction)
            firstTransactionAttributeType.MinLength = 0
            firstTransactionAttributeType.DefaultValue = String.Empty

            Dim reportAttributeTypes = New List(Of Skidata.Services.AttributeTypeView)
            reportAttributeTypes.Add(firstTransactionAttributeType)

            Dim cardSerialNumberAttributeType As New Skidata.Services.StringAttributeTypeView()
            cardSerialNumberAttributeType.StringRepresentation = FindMessage(LocalizationEnum.CardSerialNumber)
            cardSerialNumberAttributeType.MinLength = 0
            cardSerialNumberAttributeType.DefaultValue = String.Empty
            reportAttributeTypes.Add(cardSerialNumberAttributeType)

            Dim clientNameAttributeType As New Skidata.Services.StringAttributeTypeView()
            clientNameAttributeType.StringRepresentation = FindMessage(LocalizationEnum.ClientName)
            clientNameAttributeType.MinLength = 0
            clientNameAttributeType.DefaultValue = String.Empty
            reportAttributeTypes.Add(clientNameAttributeType)

            Return reportAttributeTypes.ToArray()
        Else
            Return MyBase.GetReportAttributeTypes(login, shift, report)
        End If
    End Function
    ''' <summary>
    ''' Routes a menu entry to its builder. Every builder returns the document it also keeps in a
    ''' field.
    ''' </summary>
    Public Overrides Function GetReportDocument(ByVal login As LoginView, _
                                                ByVal shift As ShiftView, _
                                                ByVal report As Skidata.Services.ReportView, _
                                                ByVal attributes() As Skidata.Services.AttributeView, _
                                                ByVal addressee() As Skidata.Services.AttributeView) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        ' No shift or no report means no document. An Id that is not matched also gives Nothing
        ' through Case Else.
        If (shift Is Nothing) OrElse (report Is Nothing) Then Return Nothing
        Select Case report.Id
            Case _cShiftId
                Return GetShiftReport(login, shift)
            Case _cSalesId
                Return GetSalesReport(login, shift)
            Case _cB2BSalesId
                Return GetB2BCustomersSalesReport(login, shift)
            Case _cPaymentsId
                Return GetPaymentsReport(login, shift)
            Case _cPaymentsOnCreditId
                Return GetB2BCustomersPaymentsOnCreditReport(login, shift)
            Case _cCancellationId
                Return GetCancellationsReport(login, shift)
            ' Both free-products Ids share one builder; the flag chooses the detailed layout and
            ' the detailed data.
            Case _cFreeProductsId, _cFreeProductsDetailedId
                Dim detailedMode As Boolean = report.Id = _cFreeProductsDetailedId
                Return GetFreeProductsReport(login, shift, detailedMode)
            Case _cLogFileId
                Return GetShiftLogFileReport(login, shift, attributes)
            Case _cDefectsId
                Return GetIssuingDefectsReport(login, shift)
            Case _cRecycledCardsId
                Return GetRecycledDataCarriersReport(login, shift)
            Case _cAttributeReport
                Return GetAttributeReport(login, shift)
            Case _cInvoiceReport
                ' Only the invoice builder receives the addressee values, and it may overwrite
                ' them.
                Return GetInvoiceReport(login, shift, attributes, addressee)
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Only the invoice entry can be sent by e-mail. It resolves the same transaction from the same
    ''' attributes as GetInvoiceReport and hands that transaction to the transaction service
    ''' manager.
    ''' </summary>
    Public Overrides Function GetReportEMail(login As LoginView, ByVal shift As ShiftView, ByVal report As Skidata.Services.ReportView, _
                                           ByVal attributes() As Skidata.Services.AttributeView, ByVal addressee() As Skidata.Services.AttributeView) As Skidata.Services.EMailView
        If (shift Is Nothing) OrElse (report Is Nothing) Then Return Nothing
        Select Case report.Id
            Case _cInvoiceReport
                Dim transaction As New GSale.GSOperation
                Dim result = GetInvoiceTransaction(login, shift, attributes, transaction)
                ' A bad card number, a missing sale or a missing shift all give Nothing here, with
                ' no error document as in the print path.
                If result <> InvoiceTransactionResultEnum.Success Then
                    Return Nothing
                End If
                Dim transactionView = HelperModule.GetTransactionViewFrom(transaction)
                Return TransactionServiceManager.MyInstance.GetInvoiceEMail(login, shift, transactionView, Nothing, Nothing)
            Case Else
                Return Nothing
        End Select
    End Function
#End Region

#Region "Standard reports"
    ''' <summary>
    ''' Builds the cash state report for the current shift. It sets the labels, writes four counters
    ''' straight into text objects, adds one data set row per cash state, then sets the currency
    ''' symbol parameters.
    ''' </summary>
    Private Function GetShiftReport(ByVal login As LoginView, _
                                    ByVal shift As ShiftView) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        If shift Is Nothing Then Return Nothing
        ' The previous document is closed and disposed before its data set and before the field is
        ' reassigned, so no document stays bound to a disposed data set.
        If _shiftReport IsNot Nothing Then
            _shiftReport.Close()
            _shiftReport.Dispose()
        End If
        If _shiftDataSet IsNot Nothing Then _shiftDataSet.Dispose()
        _shiftDataSet = New ShiftDataSet
        _shiftReport = New ShiftReport
        _shiftReport.SetDataSource(_shiftDataSet)

        ' The cash state Make runs before GetReportCashStates is read below. The Boolean it
        ' returns is ignored here, whereas the other builders use it to skip reading, so this read
        ' is always attempted.
        Dim greprt As New GReport.GReportCashState
        greprt.Make()

        Dim currencyCode As String = String.Empty
        ' currencyCode starts empty and is passed to InitializeReport together with the report and
        ' data set; afterwards it is written into every row's last column.
        InitializeReport(login, "SkiData.Resources.Objects.Shift", FindMessage(LocalizationEnum.ShiftReportTitle), _shiftReport, _shiftDataSet, currencyCode, True)
        InitializeReportShiftInfo(login, GGlobal.MyGSale.SCashState, _shiftReport)
        ViewIdentificationLabels(_shiftReport)

        ' Text objects are located by name in the report layout. A name missing from the layout,
        ' or an object of another type, makes the lookup or the CType fail and throw.
        CType(_shiftReport.ReportDefinition.ReportObjects("PrintedTickets"), TextObject).Text = FindMessage(LocalizationEnum.PrintedTickets)
        CType(_shiftReport.ReportDefinition.ReportObjects("CancelledTickets"), TextObject).Text = FindMessage(LocalizationEnum.CancelledTickets)
        CType(_shiftReport.ReportDefinition.ReportObjects("FreeTickets"), TextObject).Text = FindMessage(LocalizationEnum.FreeTickets)
        CType(_shiftReport.ReportDefinition.ReportObjects("Transactions"), TextObject).Text = FindMessage(LocalizationEnum.QuantityOfTransactions)
        CType(_shiftReport.ReportDefinition.ReportObjects("PaymentTypeColumn"), TextObject).Text = FindMessage(LocalizationEnum.PaymentTypeColumn)
        CType(_shiftReport.ReportDefinition.ReportObjects("QuantityColumn"), TextObject).Text = FindMessage(LocalizationEnum.QuantityColumn)
        CType(_shiftReport.ReportDefinition.ReportObjects("DifferenceColumn"), TextObject).Text = FindMessage(LocalizationEnum.DifferenceColumn)
        CType(_shiftReport.ReportDefinition.ReportObjects("CurrencyAmountColumn"), TextObject).Text = FindMessage(LocalizationEnum.CurrencyAmountColumn)
        CType(_shiftReport.ReportDefinition.ReportObjects("AmountColumn"), TextObject).Text = FindMessage(LocalizationEnum.AmountColumn)
        CType(_shiftReport.ReportDefinition.ReportObjects("GrandTotal"), TextObject).Text = FindMessage(LocalizationEnum.GrandTotal) & LocalizedText.Colon
        CType(_shiftReport.ReportDefinition.ReportObjects("Turnover"), TextObject).Text = FindMessage(LocalizationEnum.Turnover) & LocalizedText.Colon

        ' The printed-ticket counter and the first ticket number come back through ByRef
        ' arguments.
        Dim firstTicketNumber As Integer = 0
        Dim printedTickets As Integer = 0
        GGlobal.MyGSale.GetPrintedTicketNumber(firstTicketNumber, printedTickets)
        ' A first ticket number of zero shows only the count. Otherwise the number is appended:
        ' for example, 12 printed from 1001 shows "12 (<first ticket label>: 1001)", where the
        ' colon comes from the localized colon text.
        If firstTicketNumber = 0 Then
            CType(_shiftReport.ReportDefinition.ReportObjects("PrintedTicketsValue"), TextObject).Text = printedTickets.ToString
        Else
            CType(_shiftReport.ReportDefinition.ReportObjects("PrintedTicketsValue"), TextObject).Text = printedTickets.ToString & " (" & FindMessage(LocalizationEnum.FirstTicketNumber) & LocalizedText.Colon & " " & firstTicketNumber.ToString & ")"
        End If

        Dim cancelledTickets As Integer = 0
        Dim balance As Double = 0
        ' Shows the cancelled count with the balance formatted in the main currency: for example,
        ' 3 cancellations give "3 (<formatted balance>)".
        GGlobal.MyGSale.GetCancelledTicket(cancelledTickets, balance)
        CType(_shiftReport.ReportDefinition.ReportObjects("CancelledTicketsValue"), TextObject).Text = cancelledTickets.ToString & " (" & GGlobal.MyGData.MainCurrency.FormatCurr(balance) & ")"

        Dim freeTickets As Integer = 0
        GGlobal.MyGSale.GetFreeTicket(freeTickets)
        CType(_shiftReport.ReportDefinition.ReportObjects("FreeTicketsValue"), TextObject).Text = freeTickets.ToString

        Dim nbTransactions As Integer = 0
        GGlobal.MyGSale.GetTransactionQuantity(nbTransactions)
        CType(_shiftReport.ReportDefinition.ReportObjects("TransactionsValue"), TextObject).Text = nbTransactions.ToString

        Dim withCode As Boolean = True
        Dim grepCashStates As New List(Of GReport.GRCashState)
        If GGlobal.MyGReport.GetReportCashStates(grepCashStates) And Not grepCashStates Is Nothing Then
            For Each grepCashState As GReport.GRCashState In grepCashStates
                ' The payment type is looked up by an id formed from the global company code and
                ' the row's payment type code; the lookup may return Nothing.
                Dim paymentType As GData.GPaymentType = HelperModule.GetGPaymentType(FormatId(GGlobal.MyGData.CompanyCode, grepCashState.PaymentTypeCode))

                ' withCode is True when the payment type exists and is flagged as principal
                ' currency, or when the row's currency alpha code equals the main currency's. A
                ' missing payment type therefore still gives True for rows in the main currency.
                withCode = (paymentType IsNot Nothing AndAlso paymentType.PrincipalCurrency.Value) OrElse grepCashState.CodeAlpha.Value = GGlobal.MyGData.MainCurrency.CodeAlpha.Value
                ' Values are given by position, so this array must follow the column order of the
                ' ShiftReport table, ending with withCode and currencyCode.
                _shiftDataSet.ShiftReport.Rows.Add(New Object() {grepCashState.PaymentTypeCode.Value, _
                                                                 GGlobal.MyGData.GetLabel(grepCashState), _
                                                                 grepCashState.NbOperation.ToString, _
                                                                 grepCashState.Amount.Value, _
                                                                 grepCashState.Difference.Value, _
                                                                 grepCashState.currencyAmount.Value, _
                                                                 grepCashState.Format_Renamed.Value, _
                                                                 grepCashState.CodeAlpha.Value, _
                                                                 grepCashState.OrderPaymentType.Value, _
                                                                 withCode, _
                                                                 currencyCode})
            Next
        End If

        ' PCurrencyPlace says whether the main currency symbol goes before or after the amount.
        ' When WithBlank is set, a space is added on the side that faces the amount: symbol "ABC"
        ' placed first becomes "ABC ", and placed after becomes " ABC". Without WithBlank the
        ' symbol is used unchanged.
        Dim currencySymbol As String = GGlobal.MyGData.MainCurrency.CodeAlpha.VBtoCR
        If GGlobal.MyGData.MainCurrency.WithBlank.Value Then
            If GGlobal.MyGData.MainCurrency.SymbolFirst.Value Then
                _shiftReport.SetParameterValue("PCurrencyPlace", "Before")
                currencySymbol &= " "
            Else
                _shiftReport.SetParameterValue("PCurrencyPlace", "After")
                currencySymbol = " " & currencySymbol
            End If
        Else
            If GGlobal.MyGData.MainCurrency.SymbolFirst.Value Then
                _shiftReport.SetParameterValue("PCurrencyPlace", "Before")
            Else
                _shiftReport.SetParameterValue("PCurrencyPlace", "After")
            End If
        End If
        ' The symbol is passed already converted by VBtoCR, with any space added above.
        _shiftReport.SetParameterValue("PMainCodeAlpha", currencySymbol)
        _shiftReport.SetParameterValue("PMainCurrency", FindMessage(LocalizationEnum.MainCurrency))
        _shiftReport.SetParameterValue("POtherCurrencies", FindMessage(LocalizationEnum.OtherCurrencies))

        Return _shiftReport
    End Function
    ''' <summary>
    ''' Builds the sales book report. When the book's Make returns True, the reading step is
    ''' skipped, and the report shows its labels and shift data with no rows.
    ''' </summary>
    Private Function GetSalesReport(ByVal login As LoginView, _
                                    ByVal shift As ShiftView) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        If shift Is Nothing Then Return Nothing
        If _salesReport IsNot Nothing Then
            _salesReport.Close()
            _salesReport.Dispose()
        End If
        If _salesDataSet IsNot Nothing Then _salesDataSet.Dispose()
        _salesDataSet = New SalesDataSet
        _salesReport = New SalesReport
        _salesReport.SetDataSource(_salesDataSet)

        ' Make runs before the labels are set, and its result decides below whether
        ' GetReportSSaleBooks is read at all.
        Dim noResult As Boolean = (New GReport.GReportSSaleBook).Make()

        Dim currencyCode As String = String.Empty
        InitializeReport(login, "SkiData.Resources.Objects.Product", FindMessage(LocalizationEnum.SalesReportTitle), _salesReport, _salesDataSet, currencyCode, True)
        InitializeReportShiftInfo(login, GGlobal.MyGSale.SCashState, _salesReport)
        ViewIdentificationLabels(_salesReport)
        ViewAmountLabel(_salesReport)
        ViewColumnLabel(_salesReport)

        If Not noResult Then
            Dim grepSSaleBooks As New List(Of GReport.GRSSaleBook)
            If GGlobal.MyGReport.GetReportSSaleBooks(grepSSaleBooks) And Not grepSSaleBooks Is Nothing Then
                For Each grepSSaleBook As GReport.GRSSaleBook In grepSSaleBooks
                    ' The row array follows the SalesReport table's column order, ending with the
                    ' currency code from InitializeReport.
                    _salesDataSet.SalesReport.Rows.Add(New Object() {grepSSaleBook.CompanyCode.Value, _
                                                                    grepSSaleBook.CompanyName.Value, _
                                                                    grepSSaleBook.Ticket.Value, _
                                                                    grepSSaleBook.PriceGroupCode.Value, _
                                                                    grepSSaleBook.PriceGroupLabel.Value, _
                                                                    GGlobal.MyGData.GetLabel(grepSSaleBook), _
                                                                    grepSSaleBook.Quantity, _
                                                                    grepSSaleBook.UnitPrice.Value, _
                                                                    grepSSaleBook.EuroUnitPrice.Value, _
                                                                    grepSSaleBook.Amount.Value, _
                                                                    grepSSaleBook.euroAmount.Value, _
                                                                    currencyCode})
                Next
            End If
        End If

        Return _salesReport
    End Function
    ''' <summary>
    ''' Builds the cancellations report from three sources: cash desks from the data layer,
    ''' cancelled operations from a direct OleDb query on SOperation, and the login company's price
    ''' groups.
    ''' </summary>
    Private Function GetCancellationsReport(ByVal login As LoginView, _
                                            ByVal shift As ShiftView) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        If shift Is Nothing Then Return Nothing
        If _cancellationsReport IsNot Nothing Then
            _cancellationsReport.Close()
            _cancellationsReport.Dispose()
        End If
        If _cancellationsDataSet IsNot Nothing Then _cancellationsDataSet.Dispose()
        _cancellationsDataSet = New CancellationsDataSet
        _cancellationsReport = New CancellationsReport
        _cancellationsReport.SetDataSource(_cancellationsDataSet)

        Dim currencyCode As String = String.Empty
        InitializeReport(login, "SkiData.Resources.Actions.Product-Delete", FindMessage(LocalizationEnum.CancellationsReportTitle), _cancellationsReport, _cancellationsDataSet, currencyCode, True)
        InitializeReportShiftInfo(login, GGlobal.MyGSale.SCashState, _cancellationsReport)
        ViewIdentificationLabels(_cancellationsReport)
        ViewColumnLabel(_cancellationsReport)
        ViewAmountLabel(_cancellationsReport)

        'Fill the CashDesk table
        Dim gtabCashDesk As New GData.GCashDesk
        ' Cash desks are read with a find-first and find-next cursor seeded with currencyCode. The
        ' loop stops at the first failed find, and if the first find fails the CashDesk table
        ' stays empty.
        Dim findSuccessFlag As Boolean = GGlobal.MyGData.FindFirstCashDesk(New GBasic.GBString(currencyCode), gtabCashDesk)
        Do While findSuccessFlag
            _cancellationsDataSet.CashDesk.Rows.Add(New Object() {gtabCashDesk.Code.Value, _
                                                                  gtabCashDesk.CompanyCode.Value, _
                                                                  GGlobal.MyGData.GetLabel(gtabCashDesk)})
            findSuccessFlag = GGlobal.MyGData.FindNextCashDesk(gtabCashDesk)
        Loop

        Dim ticketNumberFieldName As String
        ' The configuration chooses which ticket number column is reported. The same name is used
        ' in the SELECT, GROUP BY and ORDER BY clauses below, so rows are sorted by that number.
        If GGlobal.MyGData.GDConfig.UseControlTicketNumber.Value Then
            ticketNumberFieldName = "NumControlTicket"
        Else
            ticketNumberFieldName = "NumFirstTicket"
        End If

        'Fill the SSaleBook table
        Dim sSQL As String = "SELECT [TicketCompanyCode], (LTRIM(RTRIM([TicketCode])) & LTRIM(RTRIM([Usage]))) As STicket,"
        ' The ticket shown is the trimmed TicketCode joined to the trimmed Usage. GROUP BY keeps
        ' the two untrimmed columns separately, so values that differ only in padding form
        ' separate groups.
        sSQL &= " [PriceGroupCode], [CashDeskCode],"
        sSQL &= " [" & ticketNumberFieldName & "] As NumTicket, [TicketLabel],"
        ' Quantities, and Amount plus Difference, are summed per group and then negated: rows
        ' summing to -2 show as 2, and rows summing to 5 show as -5.
        sSQL &= " - Sum([Quantity]) AS SQuantity,"
        sSQL &= " [TicketPrice],"
        sSQL &= " - Sum([Amount]+[Difference]) AS SAmount,"
        sSQL &= " [CompanyCode]"
        sSQL &= " FROM [SOperation]"
        ' Only rows with operation type 4 or 10 are included; the numbers are written straight
        ' into the SQL text.
        sSQL &= " WHERE ([OperationType]=" & 4 & ") or ([OperationType]=" & 10 & ")"
        sSQL &= " GROUP BY [TicketCompanyCode], [TicketCode], [Usage], [PriceGroupCode],"
        sSQL &= " [CashDeskCode], [" & ticketNumberFieldName & "], [TicketLabel], [TicketPrice], [CompanyCode]"
        sSQL &= " ORDER BY [" & ticketNumberFieldName & "] asc"
        ' Connection and fill errors are caught and dropped. A failing query leaves the
        ' SOperation table empty and the report is still returned.
        Try
            ' The query uses bracketed names and & string joining, and it is run through OleDb
            ' with the connection string from GetDatabaseConnectionString. Fill creates or fills
            ' the data set's SOperation table, which the layout reads under that name.
            Dim oleDataAdapter As New OleDb.OleDbDataAdapter(sSQL, GetDatabaseConnectionString)
            oleDataAdapter.Fill(_cancellationsDataSet, "SOperation")
        Catch ex As Exception
        End Try

        'Fill the PriceCategory table
        Dim gpricecategories As New List(Of GData.GPriceGroup)
        ' Price groups of the login's company are added so the layout can show category labels for
        ' the codes in the SOperation rows.
        If GGlobal.MyGData.FindAllPriceGroup(New GBasic.GBString(login.CompanyId), gpricecategories) Then
            For Each gpricecategory As GData.GPriceGroup In gpricecategories
                _cancellationsDataSet.PriceCategory.Rows.Add(New Object() {gpricecategory.CompanyCode.Value, _
                                                                          gpricecategory.Code.Value, _
                                                                          GGlobal.MyGData.GetLabel(gpricecategory)})
            Next
        End If

        Return _cancellationsReport
    End Function
    ''' <summary>
    ''' Builds the free products report in its plain or detailed layout. Both layouts share one data
    ''' set, and each row is filled from the free book, with extra attribute columns only in
    ''' detailed mode.
    ''' </summary>
    Private Function GetFreeProductsReport(ByVal login As LoginView, _
                                           ByVal shift As ShiftView, _
                                           ByVal detailed As Boolean) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        If shift Is Nothing Then Return Nothing
        ' Both old documents are disposed whichever variant is asked for, since both are bound to
        ' the data set that is replaced next.
        If _freeProductsReport IsNot Nothing Then
            _freeProductsReport.Close()
            _freeProductsReport.Dispose()
        End If
        If _detailedFreeProductsReport IsNot Nothing Then
            _detailedFreeProductsReport.Close()
            _detailedFreeProductsReport.Dispose()
        End If
        If _freeProductsDataSet IsNot Nothing Then _freeProductsDataSet.Dispose()
        _freeProductsDataSet = New FreeProductsDataSet

        Dim myReport As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing
        If Not detailed Then
            _freeProductsReport = New FreeProductsReport
            _freeProductsReport.SetDataSource(_freeProductsDataSet)
            myReport = _freeProductsReport
        Else
            _detailedFreeProductsReport = New DetailedFreeProductsReport
            _detailedFreeProductsReport.SetDataSource(_freeProductsDataSet)
            myReport = _detailedFreeProductsReport
        End If

        ' The company is only looked up when there is a login. It is passed to Make, and in
        ' detailed mode its FreeBookInfo settings drive the attribute columns.
        Dim gCompany As GData.GCompany = Nothing
        If login IsNot Nothing Then
            gCompany = HelperModule.GetGCompany(login.CompanyId)
        End If

        Dim currencyCode As String = String.Empty
        Dim title As String = Nothing
        If detailed Then
            title = FindMessage(LocalizationEnum.FreeProductsDetailedReportTitle)
        Else
            title = FindMessage(LocalizationEnum.FreeProductsReportTitle)
        End If
        InitializeReport(login, "SkiData.Resources.Actions.DataCarrier-View", _
                            title, myReport, _freeProductsDataSet, currencyCode, True)
        InitializeReportShiftInfo(login, GGlobal.MyGSale.SCashState, myReport)
        ViewIdentificationLabels(myReport)
        ViewAmountLabel(myReport)

        ' ProductsColumn, PriceCategoryColumn, QuantityColumn and GrandTotal must exist in both
        ' layouts. NumberColumn and AdditionalAttributeColumn are only set for the detailed one.
        CType(myReport.ReportDefinition.ReportObjects("ProductsColumn"), TextObject).Text = FindMessage(LocalizationEnum.ProductColumn)
        CType(myReport.ReportDefinition.ReportObjects("PriceCategoryColumn"), TextObject).Text = FindMessage(LocalizationEnum.PriceCategoryColumn)

        CType(myReport.ReportDefinition.ReportObjects("QuantityColumn"), TextObject).Text = FindMessage(LocalizationEnum.QuantityColumn)
        ' GrandTotal is labelled with the total-quantity text, because this report totals
        ' quantities, not amounts.
        CType(myReport.ReportDefinition.ReportObjects("GrandTotal"), TextObject).Text = FindMessage(LocalizationEnum.TotalQuantity)
        If detailed Then
            CType(myReport.ReportDefinition.ReportObjects("NumberColumn"), TextObject).Text = FindMessage(LocalizationEnum.NumberColumn)
            CType(myReport.ReportDefinition.ReportObjects("AdditionalAttributeColumn"), TextObject).Text = FindMessage(LocalizationEnum.AdditionalAttributeColumn)
        End If

        ' Make receives the company and the detailed flag. When it returns True, the free book is
        ' not read and the report has no rows.
        Dim noResult As Boolean = (New GReport.GReportSFreeBook).Make( _
                                  gCompany, detailed)

        ' The two sets of info variables are declared once, outside the row loop. Each detailed
        ' row overwrites them through InitializeAttribute's ByRef arguments, and each plain row
        ' resets them to Nothing.
        Dim info1Type As GData.GDeclaration.EMoreInfoType = GData.GDeclaration.EMoreInfoType.NULL
        Dim info1Code As String = String.Empty
        Dim info1Label As String = String.Empty
        Dim info1ListCode As String = String.Empty
        Dim listInfoListItems1() As Byte = Nothing

        Dim info2Type As GData.GDeclaration.EMoreInfoType = GData.GDeclaration.EMoreInfoType.NULL
        Dim info2Code As String = String.Empty
        Dim info2Label As String = String.Empty
        Dim info2ListCode As String = String.Empty
        Dim listInfoListItems2() As Byte = Nothing

        If Not noResult Then
            Dim grepSFreeBooks As New List(Of GReport.GRSFreeBook)
            If GGlobal.MyGReport.GetReportSFreeBooks(grepSFreeBooks) And Not grepSFreeBooks Is Nothing Then
                For Each grepSFreeBook As GReport.GRSFreeBook In grepSFreeBooks
                    'Fill the AdditionalAttributeFree table
                    If detailed Then
                        ' Each of the two configured free-book attributes is resolved for this
                        ' row's value into a type, code, label, list code and list item bytes.
                        HelperModule.InitializeAttribute(gCompany.FreeBookInfo1_CompanyCode, gCompany.FreeBookInfo1_Code, grepSFreeBook.Info1Value, info1Type, info1Code, info1Label, info1ListCode, listInfoListItems1)
                        HelperModule.InitializeAttribute(gCompany.FreeBookInfo2_CompanyCode, gCompany.FreeBookInfo2_Code, grepSFreeBook.Info2Value, info2Type, info2Code, info2Label, info2ListCode, listInfoListItems2)
                    Else
                        ' In plain mode the attribute columns are cleared, so that values left
                        ' over from an earlier row cannot appear.
                        info1Type = GData.GDeclaration.EMoreInfoType.NULL
                        info1Code = Nothing
                        info1Label = Nothing
                        info1ListCode = Nothing
                        listInfoListItems1 = Nothing

                        info2Type = GData.GDeclaration.EMoreInfoType.NULL
                        info2Code = Nothing
                        info2Label = Nothing
                        info2ListCode = Nothing
                        listInfoListItems2 = Nothing
                    End If

                    ' Rows without Info get Nothing for the Info and InfoLabel columns instead of
                    ' an empty string. The other columns, including both attribute groups and the
                    ' currency code, are written the same way in both branches.
                    If Not String.IsNullOrEmpty(grepSFreeBook.Info.Value) Then
                        _freeProductsDataSet.AdditionalAttributeFree.Rows.Add(New Object() {grepSFreeBook.PriceGroupCode.Value, _
                                                                                            grepSFreeBook.PriceGroupLabel.Value, _
                                                                                   grepSFreeBook.NumTicket, _
                                                                                    grepSFreeBook.Ticket.Value, _
                                                                                    grepSFreeBook.Label.Value, _
                                                                                   grepSFreeBook.InfoQte, _
                                                                                  grepSFreeBook.Info.Value, _
                                                                                  grepSFreeBook.InfoLabel.Value, _
                                                                   info1Code, info1Label, info1ListCode, info1Type, _
                                                                       listInfoListItems1, info2Code, info2Label, _
                                                                       info2ListCode, info2Type, listInfoListItems2, _
                                                                                    currencyCode})
                    Else
                        _freeProductsDataSet.AdditionalAttributeFree.Rows.Add(New Object() {grepSFreeBook.PriceGroupCode.Value, _
                                                                                    grepSFreeBook.PriceGroupLabel.Value, _
                                                                                   grepSFreeBook.NumTicket, _
                                                                                    grepSFreeBook.Ticket.Value, _
                                                                                    grepSFreeBook.Label.Value, _
                                                                                    grepSFreeBook.InfoQte, _
                                                                                    Nothing, _
                                                                                    Nothing, _
                                                                   info1Code, info1Label, info1ListCode, info1Type, _
                                                                       listInfoListItems1, info2Code, info2Label, _
                                                                       info2ListCode, info2Type, listInfoListItems2, _
                                                                                    currencyCode})
                    End If
                Next
            End If
        End If

        Return myReport
    End Function
    ''' <summary>
    ''' Builds the payments list. It follows the same pattern as the sales report: dispose and
    ''' rebind, Make, labels, then rows only when Make did not return True.
    ''' </summary>
    Private Function GetPaymentsReport(ByVal login As LoginView, ByVal shift As ShiftView) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        If shift Is Nothing Then Return Nothing
        If _paymentsReport IsNot Nothing Then
            _paymentsReport.Close()
            _paymentsReport.Dispose()
        End If
        If _paymentsDataSet IsNot Nothing Then _paymentsDataSet.Dispose()
        _paymentsDataSet = New PaymentsDataSet
        _paymentsReport = New PaymentsReport
        _paymentsReport.SetDataSource(_paymentsDataSet)

        Dim noResult As Boolean = (New GReport.GReportSListPayment).Make()

        Dim currencyCode As String = String.Empty
        InitializeReport(login, "SkiData.Resources.Objects.Payment", FindMessage(LocalizationEnum.PaymentsReportTitle), _paymentsReport, _paymentsDataSet, currencyCode, True)
        InitializeReportShiftInfo(login, GGlobal.MyGSale.SCashState, _paymentsReport)
        ViewIdentificationLabels(_paymentsReport)

        CType(_paymentsReport.ReportDefinition.ReportObjects("DateHourColumn"), TextObject).Text = FindMessage(LocalizationEnum.DateHourColumn)
        CType(_paymentsReport.ReportDefinition.ReportObjects("PaymentTypeColumn"), TextObject).Text = FindMessage(LocalizationEnum.PaymentTypeColumn)
        CType(_paymentsReport.ReportDefinition.ReportObjects("QuantityColumn"), TextObject).Text = FindMessage(LocalizationEnum.QuantityColumn)
        CType(_paymentsReport.ReportDefinition.ReportObjects("DifferenceColumn"), TextObject).Text = FindMessage(LocalizationEnum.DifferenceColumn)
        CType(_paymentsReport.ReportDefinition.ReportObjects("CurrencyAmountColumn"), TextObject).Text = FindMessage(LocalizationEnum.CurrencyAmountColumn)
        CType(_paymentsReport.ReportDefinition.ReportObjects("AmountColumn"), TextObject).Text = FindMessage(LocalizationEnum.AmountColumn)
        CType(_paymentsReport.ReportDefinition.ReportObjects("GrandTotal"), TextObject).Text = FindMessage(LocalizationEnum.GrandTotal) & LocalizedText.Colon
        CType(_paymentsReport.ReportDefinition.ReportObjects("Turnover"), TextObject).Text = FindMessage(LocalizationEnum.Turnover) & LocalizedText.Colon

        If Not noResult Then
            Dim grepSListPayments As New List(Of GReport.GRSListPayment)
            If GGlobal.MyGReport.GetReportSListPayments(grepSListPayments) And Not grepSListPayments Is Nothing Then
                For Each grepSListPayment As GReport.GRSListPayment In grepSListPayments
                    ' OrderPaymentType and NbOperation are written as text, while the amounts, the
                    ' euro amount, the currency amount and the operation date are written as raw
                    ' values, in the PaymentsReport table's column order.
                    _paymentsDataSet.PaymentsReport.Rows.Add(New Object() {grepSListPayment.PaymentTypeCode.Value, _
                                                                           GGlobal.MyGData.GetLabel(grepSListPayment), _
                                                                           grepSListPayment.OrderPaymentType.ToString, _
                                                                           grepSListPayment.NbOperation.ToString, _
                                                                           grepSListPayment.Amount.Value, _
                                                                           grepSListPayment.Difference.Value, _
                                                                           grepSListPayment.EuroAmount.Value, _
                                                                           grepSListPayment.CurrencyAmount.Value, _
                                                                           grepSListPayment.OperationDate.Value, _
                                                                           currencyCode})
                Next
            End If
        End If

        Return _paymentsReport
    End Function

    ''' <summary>
    ''' Builds the B2B customer sales book, with one row per term book entry. A validity text is
    ''' added per row, and the voucher caption is set after the rows.
    ''' </summary>
    Private Function GetB2BCustomersSalesReport(ByVal login As LoginView, _
                                                ByVal shift As ShiftView) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        If shift Is Nothing Then Return Nothing
        If _b2bCustomersSalesReport IsNot Nothing Then
            _b2bCustomersSalesReport.Close()
            _b2bCustomersSalesReport.Dispose()
        End If
        If _b2bCustomersSalesDataSet IsNot Nothing Then _b2bCustomersSalesDataSet.Dispose()
        _b2bCustomersSalesDataSet = New B2BSalesDataSet()
        _b2bCustomersSalesReport = New B2BSalesReport()
        _b2bCustomersSalesReport.SetDataSource(_b2bCustomersSalesDataSet)

        Dim noResult As Boolean = (New GReport.GReportSTermBook).Make()

        Dim currencyCode As String = String.Empty
        InitializeReport(login, "SkiData.Resources.Objects.B2BCustomer-Product", FindMessage(LocalizationEnum.B2BCustomersSalesReportTitle), _b2bCustomersSalesReport, _b2bCustomersSalesDataSet, currencyCode, True)
        InitializeReportShiftInfo(login, GGlobal.MyGSale.SCashState, _b2bCustomersSalesReport)
        ViewIdentificationLabels(_b2bCustomersSalesReport)
        ViewColumnLabel(_b2bCustomersSalesReport)

        CType(_b2bCustomersSalesReport.ReportDefinition.ReportObjects("B2BCustomerColumn"), TextObject).Text = FindMessage(LocalizationEnum.B2BCustomerColumn)
        CType(_b2bCustomersSalesReport.ReportDefinition.ReportObjects("TotalVoucher"), TextObject).Text = FindMessage(LocalizationEnum.TotalVoucher) & LocalizedText.Colon
        CType(_b2bCustomersSalesReport.ReportDefinition.ReportObjects("OnCredit"), TextObject).Text = FindMessage(LocalizationEnum.OnCredit) & LocalizedText.Colon
        CType(_b2bCustomersSalesReport.ReportDefinition.ReportObjects("Cash"), TextObject).Text = FindMessage(LocalizationEnum.Cash) & LocalizedText.Colon
        CType(_b2bCustomersSalesReport.ReportDefinition.ReportObjects("TotalSale"), TextObject).Text = FindMessage(LocalizationEnum.TotalSale)
        CType(_b2bCustomersSalesReport.ReportDefinition.ReportObjects("GrandTotalOnCredit"), TextObject).Text = FindMessage(LocalizationEnum.GrandTotalOnCredit) & LocalizedText.Colon
        CType(_b2bCustomersSalesReport.ReportDefinition.ReportObjects("GrandTotalCash"), TextObject).Text = FindMessage(LocalizationEnum.GrandTotalCash) & LocalizedText.Colon
        CType(_b2bCustomersSalesReport.ReportDefinition.ReportObjects("GrandTotal"), TextObject).Text = FindMessage(LocalizationEnum.GrandTotal) & LocalizedText.Colon
        CType(_b2bCustomersSalesReport.ReportDefinition.ReportObjects("ValidityDateColumn"), TextObject).Text = FindMessage(LocalizationEnum.ValidityDateColumn)
        ' SaleText is deliberately set to an empty string while OrderText gets its message, so
        ' only the order caption is printed.
        CType(_b2bCustomersSalesReport.ReportDefinition.ReportObjects("SaleText"), TextObject).Text = String.Empty
        CType(_b2bCustomersSalesReport.ReportDefinition.ReportObjects("OrderText"), TextObject).Text = FindMessage(LocalizationEnum.OrderText)

        If Not noResult Then
            ' The deposit caption is looked up once, outside the row loop, and reused for every
            ' deposit row.
            Dim depositText As String = FindMessage(LocalizationEnum.Deposit)

            Dim grepSTermBooks As New List(Of GReport.GRSTermBook)
            If GGlobal.MyGReport.GetReportSTermBooks(grepSTermBooks) And Not grepSTermBooks Is Nothing Then
                For Each grepSTermBook As GReport.GRSTermBook In grepSTermBooks
                    'Fill the B2BCustomersSalesReport table
                    Dim validityDateText As String = String.Empty
                    ' Deposit rows show the caption with the start date in brackets, for example
                    ' "<deposit text> (<start date>)". Other rows show only the formatted start
                    ' validity date.
                    If grepSTermBook.Deposit.Value Then validityDateText = depositText & " (" & grepSTermBook.StartValidityDate.DateFormatString & ")" Else validityDateText = grepSTermBook.StartValidityDate.DateFormatString
                    ' Twenty-five values in the B2BSalesReport column order. Each amount comes as
                    ' a local and euro pair: unit price, term, cash, total and order. The currency
                    ' code and the validity text come last.
                    _b2bCustomersSalesDataSet.B2BSalesReport.Rows.Add(New Object() {grepSTermBook.CompanyCode.Value, _
                                                                                   grepSTermBook.CompanyName.Value, _
                                                                                   grepSTermBook.ContractCustomerCode.Value, _
                                                                                   grepSTermBook.ContractCustomerName.Value, _
                                                                                   grepSTermBook.Voucher.Value, _
                                                                                   grepSTermBook.OperationType, _
                                                                                   grepSTermBook.Ticket.Value, _
                                                                                   grepSTermBook.TicketLabel.Value, _
                                                                                   grepSTermBook.PriceGroupCode.Value, _
                                                                                   grepSTermBook.PriceGroupLabel.Value, _
                                                                                   grepSTermBook.SaleDate.DateFormatString, _
                                                                                   grepSTermBook.UnitPrice.Value, _
                                                                                   grepSTermBook.EuroUnitPrice.Value, _
                                                                                   grepSTermBook.Quantity, _
                                                                                   grepSTermBook.TermAmount.Value, _
                                                                                   grepSTermBook.EuroTermAmount.Value, _
                                                                                   grepSTermBook.CashAmount.Value, _
                                                                                   grepSTermBook.EuroCashAmount.Value, _
                                                                                   grepSTermBook.Amount.Value, _
                                                                                   grepSTermBook.euroAmount.Value, _
                                                                                   grepSTermBook.OrderAmount.Value, _
                                                                                   grepSTermBook.EuroOrderAmount.Value, _
                                                                                   grepSTermBook.OrderQuantity, _
                                                                                   currencyCode, _
                                                                                   validityDateText})
                Next
            End If
        End If
        ' The voucher caption is a report parameter with a colon appended. It is set whether or
        ' not any rows were added.
        _b2bCustomersSalesReport.SetParameterValue("PVoucherLabel", FindMessage(LocalizationEnum.VoucherNumber) & LocalizedText.Colon)
        Return _b2bCustomersSalesReport
    End Function

    ''' <summary>
    ''' Builds the B2B payments on credit list from the term list. It follows the same dispose,
    ''' Make, label and fill pattern as the other standard reports.
    ''' </summary>
    Private Function GetB2BCustomersPaymentsOnCreditReport(ByVal login As LoginView, _
                                                           ByVal shift As ShiftView) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        If shift Is Nothing Then Return Nothing
        If _b2bCustomersPaymentsOnCreditReport IsNot Nothing Then
            _b2bCustomersPaymentsOnCreditReport.Close()
            _b2bCustomersPaymentsOnCreditReport.Dispose()
        End If
        If _b2bCustomersPaymentsOnCreditDataSet IsNot Nothing Then _b2bCustomersPaymentsOnCreditDataSet.Dispose()
        _b2bCustomersPaymentsOnCreditDataSet = New B2BPaymentsOnCreditDataSet()
        _b2bCustomersPaymentsOnCreditReport = New B2BPaymentsOnCreditReport()
        _b2bCustomersPaymentsOnCreditReport.SetDataSource(_b2bCustomersPaymentsOnCreditDataSet)

        Dim noResult As Boolean = (New GReport.GReportSListTerm).Make()

        Dim currencyCode As String = String.Empty
        InitializeReport(login, "SkiData.Resources.Objects.B2BCustomer-Payment", FindMessage(LocalizationEnum.B2BCustomersPaymentsOnCreditReportTitle), _b2bCustomersPaymentsOnCreditReport, _b2bCustomersPaymentsOnCreditDataSet, currencyCode, True)
        InitializeReportShiftInfo(login, GGlobal.MyGSale.SCashState, _b2bCustomersPaymentsOnCreditReport)
        ViewIdentificationLabels(_b2bCustomersPaymentsOnCreditReport)

        CType(_b2bCustomersPaymentsOnCreditReport.ReportDefinition.ReportObjects("B2BCustomerColumn"), TextObject).Text = FindMessage(LocalizationEnum.B2BCustomerColumn)
        CType(_b2bCustomersPaymentsOnCreditReport.ReportDefinition.ReportObjects("VoucherColumn"), TextObject).Text = FindMessage(LocalizationEnum.NumberOfVoucherColumn)
        CType(_b2bCustomersPaymentsOnCreditReport.ReportDefinition.ReportObjects("DateHourColumn"), TextObject).Text = FindMessage(LocalizationEnum.DateHourColumn)
        CType(_b2bCustomersPaymentsOnCreditReport.ReportDefinition.ReportObjects("QuantityColumn"), TextObject).Text = FindMessage(LocalizationEnum.QuantityColumn)
        CType(_b2bCustomersPaymentsOnCreditReport.ReportDefinition.ReportObjects("AmountColumn"), TextObject).Text = FindMessage(LocalizationEnum.AmountColumn)
        CType(_b2bCustomersPaymentsOnCreditReport.ReportDefinition.ReportObjects("GrandTotal"), TextObject).Text = FindMessage(LocalizationEnum.GrandTotal) & LocalizedText.Colon

        If Not noResult Then
            Dim grepSListTerms As New List(Of GReport.GRSListTerm)
            If GGlobal.MyGReport.GetReportSListTerms(grepSListTerms) And Not grepSListTerms Is Nothing Then
                For Each grepSListTerm As GReport.GRSListTerm In grepSListTerms
                    'Fill the B2BPaymentsOnCreditReport table
                    _b2bCustomersPaymentsOnCreditDataSet.B2BPaymentsOnCreditReport.Rows.Add(New Object() {grepSListTerm.CompanyCode.Value, _
                                                                       grepSListTerm.CompanyName.Value, _
                                                                       grepSListTerm.ContractCustomerCode.Value, _
                                                                       grepSListTerm.ContractCustomerName.Value, _
                                                                       grepSListTerm.Voucher.Value, _
                                                                       grepSListTerm.Amount.Value, _
                                                                       grepSListTerm.EuroAmount.Value, _
                                                                       grepSListTerm.NbOperation, _
                                                                       grepSListTerm.OperationDate.Value, _
                                                                       currencyCode})
                Next
            End If
        End If

        Return _b2bCustomersPaymentsOnCreditReport
    End Function
#End Region

#Region "Actions"
    ''' <summary>
    ''' Builds the transaction log for a range of transaction numbers. It fills operations, validity
    ''' labels, clients, errors and price groups into the main data set, and sale and payment extra
    ''' info into the subreports' shared data set.
    ''' </summary>
    Private Function GetShiftLogFileReport(ByVal login As LoginView, _
                                           ByVal shift As ShiftView, _
                                           ByVal attributes() As Skidata.Services.AttributeView) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        If shift Is Nothing Then Return Nothing
        If _shiftLogFileReport IsNot Nothing Then
            _shiftLogFileReport.Close()
            _shiftLogFileReport.Dispose()
        End If
        If _shiftLogFileDataSet IsNot Nothing Then _shiftLogFileDataSet.Dispose()
        _shiftLogFileDataSet = New LogFileDataSet
        _shiftLogFileReport = New LogFileReport
        _shiftLogFileReport.SetDataSource(_shiftLogFileDataSet)

        ' The extra-info data set is replaced on every call and bound to both subreports, which
        ' read from the same tables.
        If _transactionAdditionalDataSet IsNot Nothing Then _transactionAdditionalDataSet.Dispose()
        _transactionAdditionalDataSet = New CashDeskDataSet
        _shiftLogFileReport.Subreports("ProductAttribute").SetDataSource(_transactionAdditionalDataSet)
        _shiftLogFileReport.Subreports("PaymentAttribute").SetDataSource(_transactionAdditionalDataSet)

        Dim currencyCode As String = String.Empty
        InitializeReport(login, "SkiData.Resources.Objects.Shift-History", FindMessage(LocalizationEnum.LogFileReportTitle), _shiftLogFileReport, _shiftLogFileDataSet, currencyCode, True)
        ' The shift details are added as rows to the log file data set, using the global shift's
        ' company code and internal reference, instead of being set through
        ' InitializeReportShiftInfo as in the other builders.
        AddShiftInfoToLogFileDataSet(login, currencyCode, GGlobal.MyGSale.SCashState.CompanyCode, GGlobal.MyGSale.SCashState.InternalRef, _shiftLogFileDataSet)
        ViewIdentificationLabels(_shiftLogFileReport)
        ViewLogFileColumns(_shiftLogFileReport)

        ' Tracks clients already added, keyed by client code alone, so each client gets one Client
        ' row however many operations refer to it.
        Dim gclientList As New Dictionary(Of String, GGCLient.GClient)
        Dim gOperationList As New List(Of GSale.GSOperation)

        ' The range defaults to 1 through Integer.MaxValue. An unparsable first field falls back
        ' to 1; for example, entries "5" and "7" request transactions 5, 6 and 7. The attributes
        ' array must hold at least two elements.
        Dim f1, f2 As Integer
        f1 = 1
        f2 = Integer.MaxValue
        If (attributes(0) IsNot Nothing) AndAlso Not Integer.TryParse(attributes(0).Value, f1) Then
            f1 = 1
        End If
        If (attributes(0) IsNot Nothing) AndAlso Not Integer.TryParse(attributes(1).Value, f2) Then
            f2 = Integer.MaxValue
        End If
        ' Each pass fetches the operations of one transaction number. The loop ends at the first
        ' number for which nothing is found, even if later numbers exist, or once the counter
        ' passes f2. For example, with a range of 5 to 7 and no transaction 6, only transaction 5
        ' is reported.
        Dim counter As Integer = f1
        While GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(counter, GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.Other_sales, gOperationList)
            For Each gOperation As GSale.GSOperation In gOperationList

                Dim username As String = String.Empty
                If Not String.IsNullOrEmpty(gOperation.UserCode.Value) Then
                    username = gOperation.UserCode.Value
                End If
                ' A transaction with exactly one operation gets no SOperation row, but its
                ' validity label, client and errors are still added below. Operations in a
                ' currency other than the main one store CurrencyAmount in the amount column; the
                ' others store Amount.
                If gOperationList.Count = 1 Then
                ElseIf gOperation.CurrencyCode.Value <> GGlobal.MyGData.MainCurrency.Code.Value Then
                    'In case of simple currency, find the main code alpha
                    _shiftLogFileDataSet.SOperation.Rows.Add(gOperation.CompanyCode.Value,
                                                 gOperation.SCashState_InternalRef.Value,
                                                 gOperation.InternalRef, _
                                                 gOperation.TransactionCode, _
                                                 gOperation.OperationType, _
                                                 gOperation.OperationDate.Value, _
                                                 gOperation.StartValidityDate.Value, _
                                                 gOperation.EndValidityDate.Value, _
                                                 gOperation.TicketCode.Value & gOperation.Usage.ToString, _
                                                 GGlobal.MyGData.GetLabel(gOperation), _
                                                 gOperation.Quantity, _
                                                 gOperation.LinkQuantity, _
                                                 gOperation.TicketPrice.Value, _
                                                 gOperation.PriceGroupCode.Value, _
                                                 gOperation.ClientCompanyCode.Value, _
                                                 gOperation.ClientCode.Value, _
                                                 gOperation.NumFirstTicket, _
                                                 gOperation.NumControlTicket, _
                                                 gOperation.NumberOfPrinted, _
                                                 gOperation.RealNumberOfPrinted, _
                                                 gOperation.MainCurrencyCode.Value, _
                                                 gOperation.Amountlabel.Value, _
                                                 gOperation.CurrencyCode.Value, _
                                                 gOperation.Amount.Value, _
                                                 gOperation.TicketLabel.Value, _
                                                 gOperation.PaymentTypeCode.Value, _
                                                 username)
                Else
                    'Else, find the currency code alpha
                    _shiftLogFileDataSet.SOperation.Rows.Add(gOperation.CompanyCode.Value, _
                                                     gOperation.SCashState_InternalRef.Value, _
                                                     gOperation.InternalRef, _
                                                     gOperation.TransactionCode, _
                                                     gOperation.OperationType,
                                                     gOperation.OperationDate.Value, _
                                                     gOperation.StartValidityDate.Value, _
                                                     gOperation.EndValidityDate.Value, _
                                                     gOperation.TicketCode.Value & gOperation.Usage.ToString, _
                                                     GGlobal.MyGData.GetLabel(gOperation), _
                                                     gOperation.Quantity, _
                                                     gOperation.LinkQuantity, _
                                                     gOperation.TicketPrice.Value, _
                                                     gOperation.PriceGroupCode.Value, _
                                                     gOperation.ClientCompanyCode.Value, _
                                                     gOperation.ClientCode.Value, _
                                                     gOperation.NumFirstTicket, _
                                                     gOperation.NumControlTicket, _
                                                     gOperation.NumberOfPrinted, _
                                                     gOperation.RealNumberOfPrinted, _
                                                     gOperation.MainCurrencyCode.Value, _
                                                     gOperation.Amountlabel.Value, _
                                                     gOperation.CurrencyCode.Value, _
                                                     gOperation.CurrencyAmount.Value, _
                                                     gOperation.TicketLabel.Value, _
                                                     gOperation.PaymentTypeCode.Value, _
                                                     username)
                End If
                ' Every operation gets a validity label row keyed by company and internal
                ' reference, including the single-operation case that has no SOperation row.
                _shiftLogFileDataSet.SOperationValidityLabel.Rows.Add(gOperation.CompanyCode.Value, _
                                                                      gOperation.InternalRef, _
                                                                      MakeValidityLabel(gOperation))

                'Client
                Dim gclient As New GGCLient.GClient
                ' The client row is added only when the lookup succeeds and the code has not been
                ' seen before.
                If GGlobal.MyGClient.FindClient(gOperation.ClientCompanyCode, gOperation.ClientCode, gclient) AndAlso Not gclientList.ContainsKey(gclient.Code.Value) Then
                    gclientList.Add(gclient.Code.Value, gclient)
                    _shiftLogFileDataSet.Client.Rows.Add(gclient.CompanyCode.Value, gclient.Code.Value, gclient.Name.Value, gclient.SurName.Value)
                End If

                'Error
                Dim gerrorList As New List(Of GSale.GSError)
                ' Every error attached to the operation becomes an SErrors row, linked by shift
                ' and operation internal reference.
                gOperation.FindAllSErrors(gerrorList)
                For Each gError As GSale.GSError In gerrorList
                    _shiftLogFileDataSet.SErrors.Rows.Add(gError.CompanyCode.Value, _
                                                          gError.SCashState_InternalRef.Value, _
                                                          gError.InternalRef, _
                                                          gError.ErrorDate.Value, _
                                                          gError.TicketNumber, _
                                                          gError.Source, _
                                                          gError.PrinterCode, _
                                                          gError.PrinterLabel.Value, _
                                                          gError.ErrorCode, _
                                                          GGlobal.MyGData.GetLabel(gError))
                Next
            Next
            ' The counter advances once per transaction, after all of its operations, and the
            ' upper bound f2 is checked only here.
            counter = counter + 1
            If counter > f2 Then Exit While
        End While

        'Fill the PriceCategory table
        Dim gpricecategories As New List(Of GData.GPriceGroup)
        ' Price groups of the login's company are added for the layout's category labels.
        If GGlobal.MyGData.FindAllPriceGroup(New GBasic.GBString(login.CompanyId), gpricecategories) Then
            For Each gpricecategory As GData.GPriceGroup In gpricecategories
                _shiftLogFileDataSet.PriceCategory.Rows.Add(gpricecategory.CompanyCode.Value, _
                                                          gpricecategory.Code.Value, _
                                                          GGlobal.MyGData.GetLabel(gpricecategory))
            Next
        End If

        Dim gSaleMoreInfos As New List(Of GSale.GSSaleMoreInfo)
        ' All sale extra info of the current shift goes into the subreport data set, not just the
        ' info for the selected range.
        If GGlobal.MyGSale.SCashState.FindAllSSaleMoreInfo(gSaleMoreInfos) Then
            For Each SSaleMoreInfo As GSale.GSSaleMoreInfo In gSaleMoreInfos
                'Fill the Transaction table
                FillSaleAttributeDataSet(login, _
                                         SSaleMoreInfo, _
                                         _transactionAdditionalDataSet)
            Next
        End If
        ' The subreport's FColon formula becomes the localized colon wrapped in double quotes, so
        ' Crystal reads it as a string literal; VBtoCR2 converts the text before it is quoted.
        _shiftLogFileReport.Subreports("ProductAttribute").DataDefinition.FormulaFields("FColon").Text = """" & GGlobal.MyGBasic.VBtoCR2(LocalizedText.Colon) & """"

        Dim gpaymentInfos As New List(Of GSale.GSPaymentMoreInfo)
        ' Payment extra info of the whole shift is added to the same data set as the sale info.
        If GGlobal.MyGSale.SCashState.FindAllSPaymentMoreInfo(gpaymentInfos) Then
            For Each pay As GSale.GSPaymentMoreInfo In gpaymentInfos
                'Fill the Transaction table
                FillPaymentAttributeDataSet(login, _
                                         pay, _
                                         _transactionAdditionalDataSet)
            Next
        End If
        _shiftLogFileReport.Subreports("PaymentAttribute").DataDefinition.FormulaFields("FColon").Text = """" & GGlobal.MyGBasic.VBtoCR2(LocalizedText.Colon) & """"

        ' PUseControlTicketNumber lets the layout choose the same ticket number column as the
        ' configuration. PTransactionView is False for this shift-wide view.
        _shiftLogFileReport.SetParameterValue("PUseControlTicketNumber", GGlobal.MyGData.GDConfig.UseControlTicketNumber.Value)
        _shiftLogFileReport.SetParameterValue("PTransactionView", False)

        ' The two captions are set on the PrintingError subreport, named by the third argument,
        ' rather than on the main report.
        _shiftLogFileReport.SetParameterValue("PPrinterLabel", FindMessage(LocalizationEnum.PPrinterLabel), "PrintingError")
        _shiftLogFileReport.SetParameterValue("PUserLabel", FindMessage(LocalizationEnum.PUserLabel), "PrintingError")

        Return _shiftLogFileReport
    End Function
    ''' <summary>
    ''' Builds the list of recycled data carriers with one row per recycled keycard. The table is
    ''' read only when Make does not return True.
    ''' </summary>
    Private Function GetRecycledDataCarriersReport(ByVal login As LoginView, _
                                                   ByVal shift As ShiftView) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        If shift Is Nothing Then Return Nothing
        If _recycledKeycardsReport IsNot Nothing Then
            _recycledKeycardsReport.Close()
            _recycledKeycardsReport.Dispose()
        End If
        If _recycledKeycardsDataSet IsNot Nothing Then _recycledKeycardsDataSet.Dispose()
        _recycledKeycardsDataSet = New RecycledKeycardDataSet
        _recycledKeycardsReport = New RecycledKeycardReport
        _recycledKeycardsReport.SetDataSource(_recycledKeycardsDataSet)

        Dim noResult As Boolean = (New GReport.GReportSRecycledKeycard).Make()

        Dim currencyCode As String = String.Empty
        InitializeReport(login, "SkiData.Resources.Actions.DataCarrier-Recycle", FindMessage(LocalizationEnum.RecycledDataCarriersReportTitle), _recycledKeycardsReport, _recycledKeycardsDataSet, currencyCode, True)
        InitializeReportShiftInfo(login, GGlobal.MyGSale.SCashState, _recycledKeycardsReport)
        ViewIdentificationLabels(_recycledKeycardsReport)

        CType(_recycledKeycardsReport.ReportDefinition.ReportObjects("SerialNumberColumn"), TextObject).Text = FindMessage(LocalizationEnum.KeycardNumberColumn)
        CType(_recycledKeycardsReport.ReportDefinition.ReportObjects("RecycledDateColumn"), TextObject).Text = FindMessage(LocalizationEnum.KeycardRecycledDateColumn)
        CType(_recycledKeycardsReport.ReportDefinition.ReportObjects("GrandTotal"), TextObject).Text = FindMessage(LocalizationEnum.GrandTotal) & LocalizedText.Colon

        If Not noResult Then
            Dim grepSRecycledKeycards As New List(Of GReport.GRSRecycledKeycard)
            If GGlobal.MyGReport.GetReportSRecycledKeycards(grepSRecycledKeycards) And Not grepSRecycledKeycards Is Nothing Then
                For Each grepSRecycledKeycard As GReport.GRSRecycledKeycard In grepSRecycledKeycards
                    ' Each row holds company, shift and keycard references, the serial number, the
                    ' recycled date and the currency code, in the table's column order.
                    _recycledKeycardsDataSet.RecycledKeycardReport.Rows.Add(New Object() {grepSRecycledKeycard.CompanyCode.Value, _
                                                                  grepSRecycledKeycard.SCashState_InternalRef.Value, _
                                                                  grepSRecycledKeycard.InternalRef.Value, _
                                                                  grepSRecycledKeycard.SerialNumber.Value, _
                                                                  grepSRecycledKeycard.RecycledDate.Value, _
                                                                  currencyCode})
                Next
            End If
        End If

        Return _recycledKeycardsReport
    End Function
    ''' <summary>
    ''' Builds the anomalies report by scanning transactions from number 1 upward in the mode that
    ''' includes cancelled and error sales. It adds a row for each operation with errors, plus each
    ''' error itself.
    ''' </summary>
    Private Function GetIssuingDefectsReport(ByVal login As LoginView, _
                                             ByVal shift As ShiftView) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        If shift Is Nothing Then Return Nothing
        If _anomaliesReport IsNot Nothing Then
            _anomaliesReport.Close()
            _anomaliesReport.Dispose()
        End If
        If _anomaliesDataSet IsNot Nothing Then _anomaliesDataSet.Dispose()
        _anomaliesDataSet = New AnomaliesDataSet
        _anomaliesReport = New AnomaliesReport
        _anomaliesReport.SetDataSource(_anomaliesDataSet)

        Dim currencyCode As String = String.Empty
        InitializeReport(login, "SkiData.Resources.Status.DataCarrier-Damaged", FindMessage(LocalizationEnum.AnomaliesReportTitle), _anomaliesReport, _anomaliesDataSet, currencyCode, True)
        InitializeReportShiftInfo(login, GGlobal.MyGSale.SCashState, _anomaliesReport)
        ViewIdentificationLabels(_anomaliesReport)
        ViewAmountLabel(_anomaliesReport)

        CType(_anomaliesReport.ReportDefinition.ReportObjects("HourColumn"), TextObject).Text = FindMessage(LocalizationEnum.HourColumn)
        CType(_anomaliesReport.ReportDefinition.ReportObjects("OperationNumberColumn"), TextObject).Text = FindMessage(LocalizationEnum.OperationInternalRefColumn)
        CType(_anomaliesReport.ReportDefinition.ReportObjects("ProductLabelColumn"), TextObject).Text = FindMessage(LocalizationEnum.ProductLabelColumn)
        CType(_anomaliesReport.ReportDefinition.ReportObjects("TicketNumberColumn"), TextObject).Text = FindMessage(LocalizationEnum.TicketNumberColumn)
        CType(_anomaliesReport.ReportDefinition.ReportObjects("ErrorLabelColumn"), TextObject).Text = FindMessage(LocalizationEnum.ErrorLabelColumn)
        CType(_anomaliesReport.ReportDefinition.ReportObjects("SourceColumn"), TextObject).Text = FindMessage(LocalizationEnum.SourceColumn)
        CType(_anomaliesReport.ReportDefinition.ReportObjects("PrinterColumn"), TextObject).Text = FindMessage(LocalizationEnum.PrinterColumn)
        CType(_anomaliesReport.ReportDefinition.ReportObjects("GrandTotal"), TextObject).Text = FindMessage(LocalizationEnum.GrandTotal) & LocalizedText.Colon

        ' Although its name suggests a flag, this is the transaction counter, starting at 1. The
        ' scan has no upper bound and stops at the first number for which no operations are found.
        Dim bHourFirstTransactionOK As Integer = 1
        Dim gtabStrGeneralText As New GBasic.GBString
        Dim gtabSOperationFirstUnfinishedTransaction As New GSale.GSOperation
        Dim gSOperations As New List(Of GSale.GSOperation)
        Dim bfindSuccessFlagHFT As Boolean = GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(bHourFirstTransactionOK, GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.Cancelled_sales_including_error_sales, gSOperations)
        Do While bfindSuccessFlagHFT
            For Each gsOperation As GSale.GSOperation In gSOperations
                Dim gerror As New GSale.GSError
                Dim gerrorList As New List(Of GSale.GSError)
                Dim bfindSuccessFlagERRL As Boolean = gsOperation.FindAllSErrors(gerrorList)
                ' The product text is "<label> (<code><usage>)". When an operation has an empty
                ' label, the text from the previous operation is kept, because the variable is not
                ' cleared.
                If gsOperation.TicketLabel.Value.Length > 0 Then
                    gtabStrGeneralText.Value = gsOperation.TicketLabel.Value & " (" & gsOperation.TicketCode.Value & gsOperation.Usage.ToString & ")"
                End If
                ' An anomaly row is added only when the operation has errors and its transaction's
                ' operation can be found. The last column is the label of that found operation,
                ' not of the one being scanned.
                If bfindSuccessFlagERRL AndAlso GGlobal.MyGSale.FindSOperationTransaction(gsOperation.TransactionCode, gtabSOperationFirstUnfinishedTransaction) Then
                    _anomaliesDataSet.AnomaliesReport.Rows.Add(gsOperation.CompanyCode.Value, _
                                                      gsOperation.SCashState_InternalRef.Value, _
                                                      gsOperation.InternalRef, _
                                                      gsOperation.TransactionCode, _
                                                      gsOperation.OperationType, _
                                                      gsOperation.Quantity, _
                                                      gsOperation.RealNumberOfPrinted, _
                                                      gtabStrGeneralText.Value, _
                                                      GGlobal.MyGData.GetLabel(gtabSOperationFirstUnfinishedTransaction))
                End If
                ' Error rows are added for every error found, independently of whether the anomaly
                ' row above was added.
                For Each gerror In gerrorList
                    _anomaliesDataSet.SErrors.Rows.Add(gerror.CompanyCode.Value, _
                                                       gerror.SCashState_InternalRef.Value, _
                                                       gerror.InternalRef, _
                                                       gerror.ErrorDate.Value, _
                                                       gerror.TicketNumber, _
                                                       gerror.Source, _
                                                       gerror.PrinterCode, _
                                                       gerror.PrinterLabel.Value, _
                                                       gerror.ErrorCode, _
                                                       GGlobal.MyGData.GetLabel(gerror))
                Next
            Next
            bHourFirstTransactionOK = bHourFirstTransactionOK + 1
            bfindSuccessFlagHFT = GGlobal.MyGSale.SCashState.FindAllSOperationsFromTransactionEx(bHourFirstTransactionOK, GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.Cancelled_sales_including_error_sales, gSOperations)
        Loop

        _anomaliesReport.SetParameterValue("PPrinterLabel", FindMessage(LocalizationEnum.PPrinterLabel))
        _anomaliesReport.SetParameterValue("PUserLabel", FindMessage(LocalizationEnum.PUserLabel))

        Return _anomaliesReport
    End Function
    ''' <summary>
    ''' Builds the attribute report: sales grouped by the value of the one extra-info code
    ''' configured for the company, with list values shown as labels when the code uses an info
    ''' list.
    ''' </summary>
    Private Function GetAttributeReport(ByVal login As LoginView, _
                                          ByVal shift As ShiftView) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        If shift Is Nothing Then Return Nothing
        If _attributeReport IsNot Nothing Then
            _attributeReport.Close()
            _attributeReport.Dispose()
        End If
        If _attributeDataSet IsNot Nothing Then _attributeDataSet.Dispose()

        _attributeDataSet = New AttributeDataSet
        _attributeReport = New AttributeReport
        _attributeReport.SetDataSource(_attributeDataSet)


        Dim currencyCode As String = String.Empty
        InitializeReport(login, "SkiData.Resources.Objects.Product", FindMessage(LocalizationEnum.AttributeReportTitle), _attributeReport, _attributeDataSet, currencyCode, True)
        InitializeReportShiftInfo(login, GGlobal.MyGSale.SCashState, _attributeReport)
        ViewIdentificationLabels(_attributeReport)
        ViewAmountLabel(_attributeReport)
        ViewColumnLabel(_attributeReport)


        ' GetRight has already required this company to exist with a non-empty AddReportInfo_Code,
        ' which the query below depends on.
        Dim _company As GData.GCompany = HelperModule.GetGCompany(login.CompanyId)

        ' SOperation is joined to SSaleMoreInfo on both internal references, and VBtoSQLEgal
        ' supplies the comparison for the configured code. Quantity sums the extra-info quantities
        ' and Amount sums the ticket price times each quantity: price 10 with quantities 1 and 2
        ' under the same info gives 3 and 30. Rows are ordered by the info value.
        Dim Select_Sql_Qry As String = "SELECT SOperation.CompanyCode, (LTRIM(RTRIM(SOperation.TicketCode)) & LTRIM(RTRIM(SOperation.Usage))) As Ticket," &
                                        "  SOperation.PriceGroupCode,  SOperation.TicketLabel As Label, Sum(SSaleMoreInfo.Quantity) AS Quantity, SOperation.TicketPrice AS UnitPrice," &
                                        "  SUM(SOperation.TicketPrice * SSaleMoreInfo.Quantity) AS Amount,SSaleMoreInfo.Code AS MoreInfoCode, SSaleMoreInfo.Info AS MoreInfoValue" &
                                        " FROM SOperation INNER JOIN SSaleMoreInfo ON (SOperation.InternalRef = SSaleMoreInfo.SOperation_InternalRef)" &
                                        " AND (SOperation.SCashState_InternalRef = SSaleMoreInfo.SCashState_InternalRef)" &
                                        " WHERE SSaleMoreInfo.Code" & _company.AddReportInfo_Code.VBtoSQLEgal() &
                                        " GROUP BY SOperation.TicketCompanyCode, SOperation.TicketCode, SOperation.Usage,SOperation.PriceGroupCode,  SOperation.TicketLabel," &
                                        " SOperation.TicketPrice, SOperation.CompanyCode, SSaleMoreInfo.Code, SSaleMoreInfo.Info" &
                                        " ORDER BY SSaleMoreInfo.Info"

        Dim myInfItem As GData.GInfoListItem

        ' The code-to-label map is built only once per service instance, from the info list linked
        ' to the company's extra-info definition. It stays Nothing when the definition has no list
        ' code or a lookup fails.
        If moreInfoList Is Nothing Then
            Dim _MoreInfo As New GData.GMoreInfo
            If GGlobal.MyGData.FindMoreInfo(_company.AddReportInfo_CompanyCode, _company.AddReportInfo_Code, _MoreInfo) Then
                If String.IsNullOrEmpty(_MoreInfo.InfoListCode.Value) = False Then
                    Dim _InfoList As New GData.GInfoList
                    If GGlobal.MyGData.FindInfoList(_MoreInfo.InfoList_CompanyCode, _MoreInfo.InfoListCode, _InfoList) Then
                        moreInfoList = New Dictionary(Of String, String)
                        myInfItem = New GData.GInfoListItem
                        If GGlobal.MyGData.FindFirstInfoListItem(_InfoList, myInfItem) Then
                            Do
                                ' The indexer overwrites on a repeated code, so the last item read
                                ' for a code supplies its label.
                                moreInfoList(myInfItem.Code.Value) = myInfItem.Label.Value
                            Loop Until GGlobal.MyGData.FindNextInfoListItem(myInfItem) = False
                        End If
                    End If
                End If
            End If
        End If

        Dim lReccount As Integer
        Dim res As DAO.Recordset = Nothing
        ' The query returns a DAO recordset, which is walked until EOF. It is closed only when the
        ' query succeeded, and a failed query leaves the table empty.
        If (GGlobal.MyGSale.ExecuteQueryWithResult(Select_Sql_Qry, res, lReccount)) Then
            Do While res.EOF = False
                Dim GRepSSale As New AttributeReportValue
                GRepSSale.Fill(res)

                If (moreInfoList IsNot Nothing) Then
                    Dim infoLabel As String = Nothing
                    ' Known values are shown as label plus code: a value "A1" whose list label is
                    ' "Adult" becomes "Adult (A1)". Values not in the list, or any value when
                    ' there is no list, stay as they are.
                    If moreInfoList.TryGetValue(GRepSSale.MoreInfoValue.Value, infoLabel) Then
                        Dim str As String = infoLabel & " (" & GRepSSale.MoreInfoValue.Value & ")"
                        GRepSSale.MoreInfoValue.Value = str
                    End If
                End If

                ' The rows go into the attribute data set's SalesReport table in the order of the
                ' query's aliases.
                _attributeDataSet.SalesReport.Rows.Add(New Object() {GRepSSale.CompanyCode.Value,
                                                             GRepSSale.Ticket.Value,
                                                             GRepSSale.PriceGroupCode.Value,
                                                             GRepSSale.Label.Value,
                                                              GRepSSale.Quantity.Value,
                                                              GRepSSale.UnitPrice.Value,
                                                              GRepSSale.Amount.Value,
                                                              GRepSSale.MoreInfoCode.Value,
                                                              GRepSSale.MoreInfoValue.Value})
                res.MoveNext()
            Loop
            res.Close()
        End If

        'Fill the PriceCategory table
        Dim gpricecategories As New List(Of GData.GPriceGroup)
        ' Price groups of the login's company are added for the layout's category labels.
        If GGlobal.MyGData.FindAllPriceGroup(New GBasic.GBString(login.CompanyId), gpricecategories) Then
            For Each gpricecategory As GData.GPriceGroup In gpricecategories
                _attributeDataSet.PriceGroup.Rows.Add(New Object() {gpricecategory.CompanyCode.Value,
                                                          gpricecategory.Code.Value,
                                                          GGlobal.MyGData.GetLabel(gpricecategory)})
            Next
        End If
        Return _attributeReport
    End Function
#End Region

#Region "Invoice reports"
    ''' <summary>
    ''' Finds the transaction to invoice, trying three inputs in order: transaction number, card
    ''' serial number, then client name. The first lookup that succeeds wins. transaction is
    ''' replaced only on Success; for every other result the caller's object is left untouched.
    ''' </summary>
    Private Shared Function GetInvoiceTransaction(ByVal login As LoginView, _
                                                  ByVal shift As ShiftView, _
                                                  ByVal attributes() As Skidata.Services.AttributeView, _
                                                  ByRef transaction As GSale.GSOperation) As InvoiceTransactionResultEnum
        If shift Is Nothing Then Return InvoiceTransactionResultEnum.None

        Dim ticketNumberIsEntered As Boolean = False

        Dim cardSerialNumber As String = String.Empty
        Dim clientName As String = String.Empty
        Dim firstTransaction As Integer = 1

        ' A transaction number counts as entered only when it parses as an integer; text such as
        ' "abc" is ignored and the next input is tried. The attributes array must hold at least
        ' three elements.
        If attributes(0) IsNot Nothing AndAlso Not String.IsNullOrEmpty(attributes(0).Value) AndAlso Integer.TryParse(attributes(0).Value, firstTransaction) Then _
            ticketNumberIsEntered = True
        If attributes(1) IsNot Nothing AndAlso Not String.IsNullOrEmpty(attributes(1).Value) Then
            cardSerialNumber = attributes(1).Value
            ' A card number without a hyphen returns IncorrectCardNumber at once. This check runs
            ' before any lookup, so it wins even when a valid transaction number was also given.
            If Not cardSerialNumber.Contains("-") Then
                Return InvoiceTransactionResultEnum.IncorrectCardNumber
            End If
        End If
        If attributes(2) IsNot Nothing AndAlso Not String.IsNullOrEmpty(attributes(2).Value) Then clientName = attributes(2).Value


        Dim gSOperation = New GSale.GSOperation()
        Dim gsOperationFound As Boolean = False

        If ticketNumberIsEntered Then
            gsOperationFound = GGlobal.MyGSale.FindSOperationTransaction(firstTransaction, gSOperation)
        End If
        ' The card search needs the "CTNUM" extra-info definition in the login company. Among the
        ' operations carrying that value, it uses the first one from the current shift and loads
        ' its transaction. If none belongs to this shift, nothing is found.
        If Not gsOperationFound And (Not String.IsNullOrEmpty(cardSerialNumber)) Then
            Dim gSOperations As New GSale.GCollectionGSOperation()
            Dim gTransactions As New Dictionary(Of GSale.GSOperation, Integer)
            Dim gMore As New GData.GMoreInfo()
            If gMore.Find(New GBasic.GBString(login.CompanyId), New GBasic.GBString("CTNUM")) Then GGlobal.MyGSale.FindSOperationsFromMoreInfo(gMore, New GBasic.GBString(cardSerialNumber), gSOperations, gTransactions)
            If gSOperations.Count > 0 Then
                For Each so As GSale.GSOperation In gSOperations
                    If so.SCashState_InternalRef.Value = GGlobal.MyGSale.SCashState.InternalRef.Value Then
                        gsOperationFound = GGlobal.MyGSale.FindSOperationTransaction(so.TransactionCode, gSOperation)
                        Exit For
                    End If
                Next
            End If
        End If

        ' The client-name search takes the first operation returned, with no check of its shift.
        ' The Exit For stops after that single attempt, even if loading its transaction fails.
        If Not gsOperationFound And (Not String.IsNullOrEmpty(clientName)) Then
            Dim gsOperations = GGlobal.MyGSale.FindSOperationsFromMoreInfoValue(New GBasic.GBString(clientName))
            If gsOperations IsNot Nothing AndAlso gsOperations.Count > 0 Then
                For Each foundOperation As GSale.GSOperation In gsOperations
                    gsOperationFound = GGlobal.MyGSale.FindSOperationTransaction(foundOperation.TransactionCode, gSOperation)
                    Exit For
                Next
            End If
        End If
        If Not gsOperationFound Then Return InvoiceTransactionResultEnum.SaleNotFound

        transaction = gSOperation

        Return InvoiceTransactionResultEnum.Success
    End Function
    ''' <summary>
    ''' Builds the invoice for the resolved transaction. It chooses the B2B or standard layout,
    ''' decides whether strict addressing applies, may fill the addressee from the customer, and
    ''' then delegates to the standard invoice builder.
    ''' </summary>
    Private Function GetInvoiceReport(ByVal login As LoginView, _
                                      ByVal shift As ShiftView, _
                                      ByVal attributes() As Skidata.Services.AttributeView, _
                                      ByVal addressee() As Skidata.Services.AttributeView) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim gSOperationTicket As New GSale.GSOperation
        Dim result = GetInvoiceTransaction(login, shift, attributes, gSOperationTicket)
        ' Success has no case and falls through to build the invoice. The two failure results
        ' return a one-line error document instead of Nothing.
        Select Case result
            Case InvoiceTransactionResultEnum.None
                Return Nothing
            Case InvoiceTransactionResultEnum.IncorrectCardNumber
                Return GetErrorReport(login, shift, FindMessage(LocalizationEnum.IncorrectCardNumber))
            Case InvoiceTransactionResultEnum.SaleNotFound
                Return GetErrorReport(login, shift, FindMessage(LocalizationEnum.SaleNotFound))
        End Select

        Dim transactionView As Skidata.CashDeskServices.TransactionView = HelperModule.GetTransactionViewFrom(gSOperationTicket)

        Dim hasContractCustomer As Boolean = False
        Dim gtabContractCustomer As New GData.GContractCustomer
        ' A contract customer counts only when the transaction names one and it is found in the
        ' login company.
        If Not String.IsNullOrEmpty(gSOperationTicket.ContractCustomerCode.Value) Then
            If GGlobal.MyGData.FindContractCustomer(New GBasic.GBString(login.CompanyId), gSOperationTicket.ContractCustomerCode, gtabContractCustomer) Then
                hasContractCustomer = True
            End If
        End If

        Dim stricterAddressingIsNeeded As Boolean = False
        Dim invoiceReportType As Skidata.CashDeskServices.InvoiceReportView
        ' A contract customer with a valid delivery note gets the B2B invoice layout. Strict
        ' addressing is read from the big delivery note flags, unless they are Unknown, in which
        ' case the small delivery note flags are used.
        If (hasContractCustomer AndAlso gtabContractCustomer.DeliveryNoteValid.Value) Then
            invoiceReportType = New Skidata.CashDeskServices.InvoiceReportView("B2BCustomerInvoice", "Invoice")

            If gtabContractCustomer.BigDeliveryNote <> GData.GDeclaration.EDeliveryNoteProperties.Unknown Then
                stricterAddressingIsNeeded = (gtabContractCustomer.BigDeliveryNote And GData.GDeclaration.EDeliveryNoteProperties.StrictAddressing) = GData.GDeclaration.EDeliveryNoteProperties.StrictAddressing
            Else
                stricterAddressingIsNeeded = (gtabContractCustomer.SmallDeliveryNote And GData.GDeclaration.EDeliveryNoteProperties.StrictAddressing) = GData.GDeclaration.EDeliveryNoteProperties.StrictAddressing
            End If
        Else
            ' Otherwise the standard layout is used, and strict addressing comes from the invoice
            ' preference returned for the login, the customer record and the layout.
            invoiceReportType = New Skidata.CashDeskServices.InvoiceReportView("StandardInvoice", "Invoice")
            stricterAddressingIsNeeded = (HelperModule.GetInvoicePreference(login, gtabContractCustomer, invoiceReportType) And GData.GDeclaration.EDeliveryNoteProperties.StrictAddressing) = GData.GDeclaration.EDeliveryNoteProperties.StrictAddressing
        End If

        Dim mailingIsNeeded As Boolean = stricterAddressingIsNeeded

        Dim individualCustomer As Boolean = False
        Dim b2cCustomer As New GGCLient.GClient
        Dim gsOperations As New List(Of GSale.GSOperation)
        If GGlobal.MyGSale.FindAllSOperationsFromTransactionEx(gSOperationTicket.CompanyCode, _
                                                                  gSOperationTicket.SCashState_InternalRef, _
                                                                  gSOperationTicket.TransactionCode, _
                                                                  GSale.GDeclaration.FindFirstSOperationFromTransactionModeEnum.Other_sales, _
                                                                  gsOperations) Then
            ' Only payment operations that carry a client code are checked. Each successful lookup
            ' overwrites b2cCustomer, so the last matching payment's client is used.
            For Each gsOperation In gsOperations
                If Not GGlobal.MyGSale.IsPaymentOperation(gsOperation.OperationType) Then
                    Continue For
                End If

                If String.IsNullOrEmpty(gsOperation.ClientCode.Value) Then
                    Continue For
                End If

                If GGlobal.MyGClient.FindClient(gsOperation.ClientCompanyCode, gsOperation.ClientCode, b2cCustomer) Then
                    individualCustomer = True
                End If
            Next
        End If

        Dim customAddressIsNeeded As Boolean = False
        ' When strict addressing applies and all seven addressee fields are empty, the fields are
        ' filled from the customer. The addressee array must then hold at least seven elements.
        If mailingIsNeeded Then
            If String.IsNullOrEmpty(addressee(0).Value) And String.IsNullOrEmpty(addressee(1).Value) And String.IsNullOrEmpty(addressee(2).Value) _
                And String.IsNullOrEmpty(addressee(3).Value) And String.IsNullOrEmpty(addressee(4).Value) And String.IsNullOrEmpty(addressee(5).Value) And String.IsNullOrEmpty(addressee(6).Value) Then
                If hasContractCustomer Then
                    ' FillAddressee is called for the contract customer and then for the
                    ' individual customer. The defaults copied into fields 0 to 6 come from
                    ' GetInvoiceAttributeTypes after both calls, so when both exist the later call
                    ' runs last.
                    GTransactionService.MyInstance.FillAddressee(gtabContractCustomer)
                    customAddressIsNeeded = True
                End If
                If individualCustomer Then
                    GTransactionService.MyInstance.FillAddressee(b2cCustomer)
                    customAddressIsNeeded = True
                End If
                If customAddressIsNeeded Then
                    Dim invoiceAttributeTypes = GTransactionService.MyInstance.GetInvoiceAttributeTypes(login, shift, transactionView, "Invoice", invoiceReportType)
                    For i As Integer = 0 To 6
                        addressee(i).Value = invoiceAttributeTypes(i).DefaultValue
                    Next
                End If
            End If
        Else
            ' Without strict addressing, an individual customer replaces the whole addressee array
            ' with one attribute that points to that client by its formatted id.
            If individualCustomer Then
                Dim b2cCustomerAddressee As New Skidata.Services.ListItemView(FormatId(b2cCustomer.CompanyCode, b2cCustomer.Code), "b2cCustomer")
                Dim b2cCustomerAttribute As New Skidata.Services.AttributeView(b2cCustomerAddressee.Id, b2cCustomerAddressee.StringRepresentation, Nothing, b2cCustomerAddressee, 0)
                addressee = {b2cCustomerAttribute}
            End If
        End If
        Return HelperModule.GetStandardInvoiceReport(login, shift, transactionView, addressee, invoiceReportType)
    End Function

    ''' <summary>
    ''' Builds a minimal document showing only the given message in its ErrorMessage text object.
    ''' The previous error document is disposed first, as with the other cached reports.
    ''' </summary>
    Private Function GetErrorReport(ByVal login As LoginView, _
                                          ByVal shift As ShiftView, ByVal ErrorMessage As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        If _errorReport IsNot Nothing Then
            _errorReport.Close()
            _errorReport.Dispose()
        End If
        _errorReport = New Error_rpt

        CType(_errorReport.ReportDefinition.ReportObjects("ErrorMessage"), TextObject).Text = ErrorMessage

        Return _errorReport
    End Function
#End Region
#End Region
End Class
