' Stand-in for the maker's GSale library: the values a shift's journal holds, which the shift
' history offers as filters (customers, vouchers, orders, payment types, attributes, permission
' numbers, validity start dates), each taken from the current shift's rows.
Imports System.Collections.Generic
Imports GBasic

Namespace GSale

    Partial Public Class GSCashState

        ''' <summary>
        ''' The distinct non-empty texts of one field of the shift's operations, in journal order.
        ''' </summary>
        Private Function DistinctCodes(ByVal pick As Func(Of GSOperation, GBString)) As List(Of GBString)
            Dim result As New List(Of GBString)
            Dim seen As New HashSet(Of String)
            For Each operation In Operations()
                Dim code = pick(operation)
                If code IsNot Nothing AndAlso code.Value <> "" AndAlso seen.Add(code.Value) Then result.Add(New GBString(code.Value))
            Next
            Return result
        End Function

        Public Function FindAllContractCustomer(ByRef customers As List(Of GData.GContractCustomer)) As Boolean
            customers = New List(Of GData.GContractCustomer)
            For Each code In DistinctCodes(Function(o) o.ContractCustomerCode)
                Dim customer = GData.GDataProxy.GetContractCustomer(GGBasic.FormatId(CompanyCode, code))
                If customer IsNot Nothing Then customers.Add(customer)
            Next
            Return customers.Count > 0
        End Function

        Public Function FindAllClientCodes(ByRef codes As List(Of GBString)) As Boolean
            codes = DistinctCodes(Function(o) o.ClientCode)
            Return codes.Count > 0
        End Function

        Public Function FindAllOrderCodes(ByRef codes As List(Of GBString)) As Boolean
            codes = DistinctCodes(Function(o) o.OrderCode)
            Return codes.Count > 0
        End Function

        Public Function FindAllPaymentTypes(ByRef paymentTypes As List(Of GData.GPaymentType)) As Boolean
            paymentTypes = New List(Of GData.GPaymentType)
            For Each code In DistinctCodes(Function(o) o.PaymentTypeCode)
                Dim paymentType = GData.GDataProxy.GetPaymentType(CompanyCode, code)
                If paymentType IsNot Nothing Then paymentTypes.Add(paymentType)
            Next
            Return paymentTypes.Count > 0
        End Function

    End Class

    Partial Public Class GGSale

        ''' <summary>
        ''' The vouchers of the shift, of one B2B customer when a code is given.
        ''' </summary>
        Public Function FindVouchers(ByVal contractCustomerCode As GBString, ByRef vouchers As List(Of GBString)) As Boolean
            vouchers = New List(Of GBString)
            Dim seen As New HashSet(Of String)
            For Each operation In SCashState.Operations()
                If operation.Voucher.Value = "" Then Continue For
                If contractCustomerCode IsNot Nothing AndAlso operation.ContractCustomerCode.Value <> contractCustomerCode.Value Then Continue For
                If seen.Add(operation.Voucher.Value) Then vouchers.Add(New GBString(operation.Voucher.Value))
            Next
            Return vouchers.Count > 0
        End Function

        Public Function FindVouchers(ByRef vouchers As List(Of GBString)) As Boolean
            Return FindVouchers(Nothing, vouchers)
        End Function

        Public Function FindSPermissionNumbers(ByRef numbers As List(Of Integer)) As Boolean
            numbers = New List(Of Integer)
            For Each operation In SCashState.Operations()
                If operation.NumFirstTicket > 0 AndAlso Not numbers.Contains(operation.NumFirstTicket) Then numbers.Add(operation.NumFirstTicket)
            Next
            Return numbers.Count > 0
        End Function

        Public Function FindSStartValidityDate(ByRef dates As List(Of Date)) As Boolean
            dates = New List(Of Date)
            For Each operation In SCashState.Operations()
                If Not operation.StartValidityDate.DateIsNull() AndAlso Not dates.Contains(operation.StartValidityDate.Value.Date) Then dates.Add(operation.StartValidityDate.Value.Date)
            Next
            Return dates.Count > 0
        End Function

        ''' <summary>
        ''' The attributes (more-infos) the shift's sale lines carry.
        ''' </summary>
        Public Function FindSSaleMoreInfos(ByRef moreInfos As List(Of GData.GMoreInfo)) As Boolean
            Dim infos As List(Of GSSaleMoreInfo) = Nothing
            SCashState.FindAllSSaleMoreInfo(infos)
            moreInfos = MoreInfosOf(infos.ConvertAll(Function(i) i.Code.Value))
            Return moreInfos.Count > 0
        End Function

        Public Function FindSPaymentMoreInfos(ByRef moreInfos As List(Of GData.GMoreInfo)) As Boolean
            Dim infos As List(Of GSPaymentMoreInfo) = Nothing
            SCashState.FindAllSPaymentMoreInfo(infos)
            moreInfos = MoreInfosOf(infos.ConvertAll(Function(i) i.Code.Value))
            Return moreInfos.Count > 0
        End Function

        Private Function MoreInfosOf(ByVal codes As List(Of String)) As List(Of GData.GMoreInfo)
            Dim result As New List(Of GData.GMoreInfo)
            Dim seen As New HashSet(Of String)
            For Each code In codes
                If Not seen.Add(code) Then Continue For
                Dim moreInfo = GData.GDataProxy.GetMoreInfo(GGBasic.FormatId(SCashState.CompanyCode, code))
                If moreInfo IsNot Nothing Then result.Add(moreInfo)
            Next
            Return result
        End Function

        ''' <summary>
        ''' The values one attribute takes on the shift's sale lines.
        ''' </summary>
        Public Function FindSSaleMoreInfoValues(ByVal code As GBString, ByRef values As GCompanyCodeLabelCollection) As Boolean
            Dim infos As List(Of GSSaleMoreInfo) = Nothing
            SCashState.FindAllSSaleMoreInfo(infos)
            values = ValuesOf(code, infos.ConvertAll(Function(i) Tuple.Create(i.Code.Value, i.Info.Value)))
            Return values.Count > 0
        End Function

        Public Function FindSPaymentMoreInfoValues(ByVal code As GBString, ByRef values As GCompanyCodeLabelCollection) As Boolean
            Dim infos As List(Of GSPaymentMoreInfo) = Nothing
            SCashState.FindAllSPaymentMoreInfo(infos)
            values = ValuesOf(code, infos.ConvertAll(Function(i) Tuple.Create(i.Code.Value, i.Info.Value)))
            Return values.Count > 0
        End Function

        Private Function ValuesOf(ByVal code As GBString, ByVal infos As List(Of Tuple(Of String, String))) As GCompanyCodeLabelCollection
            Dim result As New GCompanyCodeLabelCollection
            For Each info In infos
                If info.Item1 = code.Value AndAlso info.Item2 <> "" AndAlso Not result.Exists(Function(v) v.Code = info.Item2) Then
                    result.Add(New GCompanyCodeLabel With {.CompanyCode = SCashState.CompanyCode.Value, .Code = info.Item2, .Label = info.Item2})
                End If
            Next
            Return result
        End Function

    End Class

End Namespace
