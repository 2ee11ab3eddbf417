' Stand-in for the cash-desk host's service contracts, device part: the interfaces a fiscal device
' and a payment terminal driver implement, and the data they are sent and answer.
Imports System.Globalization

Namespace Skidata.FiscalDevices

    Public Interface IFiscalDevice
        Inherits IDisposable

        ReadOnly Property Capabilities As DeviceCapabilities
        ReadOnly Property DeviceState As StateInfo
        Function Install(configuration As FiscalDeviceConfiguration) As MethodResult
        Sub SetDisplayLanguage(culture As CultureInfo)
        Sub OpenTransaction(transaction As TransactionData)
        Sub AddItem(item As Item)
        Sub AddPayment(payment As Payment)
        Sub CloseTransaction()
        Sub EndOfDay()
    End Interface

    ''' <summary>Implemented by the devices that keep the cashier's shift.</summary>
    Public Interface IShift
        Sub OpenShift(cashier As Cashier)
        Sub CloseShift()
    End Interface

    Public Class MethodResult
        Public Sub New(methodSuccessful As Boolean, description As String)
            Me.MethodSuccessful = methodSuccessful
            Me.Description = description
        End Sub

        Public ReadOnly Property MethodSuccessful As Boolean
        Public ReadOnly Property Description As String
    End Class

    Public Class DeviceCapabilities
        Public Property SendSaleWithZeroTurnover As Boolean
    End Class

    Public Class StateInfo
        Public Property FiscalDeviceReady As Boolean
        Public Property ErrorCode As Integer
        Public Property Description As String
    End Class

    Public Enum DeviceType
        TYPE_WITHOUT_SESAM_MAIN
    End Enum

    Public Enum ItemType
        ProductOperation
    End Enum

    Public Enum PaymentType
        OrdinaryCash
        TermPayment
        Payment
    End Enum

    Public Class Contact
        Public Sub New(name As String, address1 As String, address2 As String, town As String, postCode As String, country As String, taxId As String)
            Me.Name = name
            Me.Address1 = address1
            Me.Address2 = address2
            Me.Town = town
            Me.PostCode = postCode
            Me.Country = country
            Me.TaxId = taxId
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Address1 As String
        Public ReadOnly Property Address2 As String
        Public ReadOnly Property Town As String
        Public ReadOnly Property PostCode As String
        Public ReadOnly Property Country As String
        Public ReadOnly Property TaxId As String
    End Class

    Public Class FiscalDeviceConfiguration
        Public Sub New(serialNumber As String, deviceId As String, deviceType As DeviceType, cashDeskName As String, cashDeskId As String, communicationChannel As String, currencyIsoCode As String, owner As Contact)
            Me.SerialNumber = serialNumber
            Me.DeviceId = deviceId
            Me.DeviceType = deviceType
            Me.CashDeskName = cashDeskName
            Me.CashDeskId = cashDeskId
            Me.CommunicationChannel = communicationChannel
            Me.CurrencyIsoCode = currencyIsoCode
            Me.Owner = owner
        End Sub

        Public ReadOnly Property SerialNumber As String
        Public ReadOnly Property DeviceId As String
        Public ReadOnly Property DeviceType As DeviceType
        Public ReadOnly Property CashDeskName As String
        Public ReadOnly Property CashDeskId As String
        Public ReadOnly Property CommunicationChannel As String
        Public ReadOnly Property CurrencyIsoCode As String
        Public ReadOnly Property Owner As Contact
    End Class

    Public Class Cashier
        Public Sub New(name As String, code As String, shiftId As String)
            Me.Name = name
            Me.Code = code
            Me.ShiftId = shiftId
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Code As String
        Public ReadOnly Property ShiftId As String
    End Class

    Public Class TransactionData
        Public Sub New(transactionDate As Date, voucher As String, customer As Contact, training As Boolean, transactionId As String)
            Me.TransactionDate = transactionDate
            Me.Voucher = voucher
            Me.Customer = customer
            Me.Training = training
            Me.TransactionId = transactionId
        End Sub

        Public ReadOnly Property TransactionDate As Date
        Public ReadOnly Property Voucher As String
        Public ReadOnly Property Customer As Contact
        Public ReadOnly Property Training As Boolean
        Public ReadOnly Property TransactionId As String
    End Class

    Public Class Discount
        Public Sub New(percent As Integer, text As String)
            Me.Percent = percent
            Me.Text = text
        End Sub

        Public ReadOnly Property Percent As Integer
        Public ReadOnly Property Text As String
    End Class

    Public Class Item
        Public Sub New(id As String, code As String, text As String, quantity As Integer, description As String, unitPrice As Decimal, amount As Decimal, taxId As String, type As ItemType, discount As Discount)
            Me.Id = id
            Me.Code = code
            Me.Text = text
            Me.Quantity = quantity
            Me.Description = description
            Me.UnitPrice = unitPrice
            Me.Amount = amount
            Me.TaxId = taxId
            Me.Type = type
            Me.Discount = discount
        End Sub

        Public ReadOnly Property Id As String
        Public ReadOnly Property Code As String
        Public ReadOnly Property Text As String
        Public ReadOnly Property Quantity As Integer
        Public ReadOnly Property Description As String
        Public ReadOnly Property UnitPrice As Decimal
        Public ReadOnly Property Amount As Decimal
        Public ReadOnly Property TaxId As String
        Public ReadOnly Property Type As ItemType
        Public ReadOnly Property Discount As Discount
    End Class

    Public Class ForeignCurrencyAmount
        Public Sub New(amount As Decimal, currencyIsoCode As String)
            Me.Amount = amount
            Me.CurrencyIsoCode = currencyIsoCode
        End Sub

        Public ReadOnly Property Amount As Decimal
        Public ReadOnly Property CurrencyIsoCode As String
    End Class

    Public Class Payment
        Public Sub New(amount As Decimal, type As PaymentType, code As String, text As String, foreignCurrency As ForeignCurrencyAmount, change As Decimal)
            Me.Amount = amount
            Me.Type = type
            Me.Code = code
            Me.Text = text
            Me.ForeignCurrency = foreignCurrency
            Me.Change = change
        End Sub

        Public ReadOnly Property Amount As Decimal
        Public ReadOnly Property Type As PaymentType
        Public ReadOnly Property Code As String
        Public ReadOnly Property Text As String
        Public ReadOnly Property ForeignCurrency As ForeignCurrencyAmount
        Public ReadOnly Property Change As Decimal
    End Class

End Namespace

Namespace Skidata.ElectronicPayment

    Public Interface ITerminal
        Inherits IDisposable

        ''' <summary>What the driver reports while it works.</summary>
        Event Trace As EventHandler(Of TraceEventArgs)
        Function BeginInstall(configuration As TerminalConfiguration) As Boolean
        Sub EndInstall()
        ''' <summary>Debits the amount; returns when the terminal has answered.</summary>
        Function Debit(transaction As TransactionData) As TransactionResult
        ''' <summary>Stops a debit that is running.</summary>
        Sub Cancel()
    End Interface

    ''' <summary>Implemented by the terminals that offer several ways to pay.</summary>
    Public Interface IPaymentSelector
        Function GetPaymentSelectors() As PaymentSelector()
        Sub [Select](selector As PaymentSelector)
    End Interface

    Public Class PaymentSelector
        Public Sub New(shortName As String, name As String)
            Me.ShortName = shortName
            Me.Name = name
        End Sub

        Public ReadOnly Property ShortName As String
        Public ReadOnly Property Name As String
    End Class

    Public Class TerminalConfiguration
        Public Property CommunicationChannel As String
        Public Property DeviceId As String
    End Class

    Public Class TransactionData
        Public Sub New(amount As Decimal)
            Me.Amount = amount
        End Sub

        Public ReadOnly Property Amount As Decimal
    End Class

    Public MustInherit Class TransactionResult
    End Class

    Public Class TransactionDoneResult
        Inherits TransactionResult
    End Class

    Public Class TransactionFailedResult
        Inherits TransactionResult

        Public Sub New(operatorDisplayText As String)
            Me.OperatorDisplayText = operatorDisplayText
        End Sub

        Public ReadOnly Property OperatorDisplayText As String
    End Class

    Public Class TraceEventArgs
        Inherits EventArgs

        Public Sub New(level As TraceLevel, message As String)
            Me.Level = level
            Me.Message = message
        End Sub

        Public ReadOnly Property Level As TraceLevel
        Public ReadOnly Property Message As String
    End Class

End Namespace
