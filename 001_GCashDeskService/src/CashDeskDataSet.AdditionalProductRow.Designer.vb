Partial Public Class CashDeskDataSet
    Inherits Global.System.Data.DataSet
    
    Partial Public Class AdditionalProductRow
        Inherits Global.System.Data.DataRow
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Quantity() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.QuantityColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Quantity' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.QuantityColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property MainCurrencyCode() As String
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.MainCurrencyCodeColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'MainCurrencyCode' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.MainCurrencyCodeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property TicketPrice() As Double
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.TicketPriceColumn),Double)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'TicketPrice' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.TicketPriceColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Amount() As Double
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.AmountColumn),Double)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Amount' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.AmountColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Difference() As Double
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.DifferenceColumn),Double)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Difference' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.DifferenceColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property CurrencyCode() As String
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.CurrencyCodeColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CurrencyCode' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.CurrencyCodeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property CurrencyTicketPrice() As Double
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.CurrencyTicketPriceColumn),Double)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CurrencyTicketPrice' in table 'AdditionalProduct' is DBNul"& _ 
                            "l.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.CurrencyTicketPriceColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property CurrencyAmount() As Double
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.CurrencyAmountColumn),Double)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CurrencyAmount' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.CurrencyAmountColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property TaxRate() As Double
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.TaxRateColumn),Double)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'TaxRate' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.TaxRateColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property DiscountRate() As Double
            Get
                Return CType(Me(Me.tableAdditionalProduct.DiscountRateColumn),Double)
            End Get
            Set
                Me(Me.tableAdditionalProduct.DiscountRateColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property PriceGroupCode() As String
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.PriceGroupCodeColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'PriceGroupCode' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.PriceGroupCodeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property ContractCustomerCode() As String
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.ContractCustomerCodeColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ContractCustomerCode' in table 'AdditionalProduct' is DBNu"& _ 
                            "ll.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.ContractCustomerCodeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Voucher() As String
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.VoucherColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Voucher' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.VoucherColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property ClientCompanyCode() As String
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.ClientCompanyCodeColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ClientCompanyCode' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.ClientCompanyCodeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property ClientCode() As String
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.ClientCodeColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ClientCode' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.ClientCodeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property OrderCompanyCode() As String
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.OrderCompanyCodeColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'OrderCompanyCode' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.OrderCompanyCodeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property OrderCode() As String
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.OrderCodeColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'OrderCode' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.OrderCodeColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property StartValidityDate() As Date
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.StartValidityDateColumn),Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'StartValidityDate' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.StartValidityDateColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property EndValidityDate() As Date
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.EndValidityDateColumn),Date)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'EndValidityDate' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.EndValidityDateColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property NumFirstTicket() As Long
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.NumFirstTicketColumn),Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'NumFirstTicket' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.NumFirstTicketColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property NumControlTicket() As Long
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.NumControlTicketColumn),Long)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'NumControlTicket' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.NumControlTicketColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property NumberOfPrinted() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.NumberOfPrintedColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'NumberOfPrinted' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.NumberOfPrintedColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property NumberOfDuplicate() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.NumberOfDuplicateColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'NumberOfDuplicate' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.NumberOfDuplicateColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property RealNumberOfPrinted() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.RealNumberOfPrintedColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'RealNumberOfPrinted' in table 'AdditionalProduct' is DBNul"& _ 
                            "l.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.RealNumberOfPrintedColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property RealNumberOfDuplicate() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.RealNumberOfDuplicateColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'RealNumberOfDuplicate' in table 'AdditionalProduct' is DBN"& _ 
                            "ull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.RealNumberOfDuplicateColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property LinkQuantity() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.LinkQuantityColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'LinkQuantity' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.LinkQuantityColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Label() As String
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.LabelColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Label' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.LabelColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property AmountLabel() As String
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.AmountLabelColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'AmountLabel' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.AmountLabelColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property ExternalRef() As String
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.ExternalRefColumn),String)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'ExternalRef' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.ExternalRefColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property NumberOfUnit() As Integer
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.NumberOfUnitColumn),Integer)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'NumberOfUnit' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.NumberOfUnitColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property CautionInternalRef() As Double
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.CautionInternalRefColumn),Double)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'CautionInternalRef' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.CautionInternalRefColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property Deposit() As Byte
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.DepositColumn),Byte)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'Deposit' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.DepositColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Property IsAlreadyStored() As Short
            Get
                Try 
                    Return CType(Me(Me.tableAdditionalProduct.IsAlreadyStoredColumn),Short)
                Catch e As Global.System.InvalidCastException
                    Throw New Global.System.Data.StrongTypingException("The value for column 'IsAlreadyStored' in table 'AdditionalProduct' is DBNull.", e)
                End Try
            End Get
            Set
                Me(Me.tableAdditionalProduct.IsAlreadyStoredColumn) = value
            End Set
        End Property
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsCompanyCodeNull() As Boolean
            Return Me.IsNull(Me.tableAdditionalProduct.CompanyCodeColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetCompanyCodeNull()
            Me(Me.tableAdditionalProduct.CompanyCodeColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsSCashState_InternalRefNull() As Boolean
            Return Me.IsNull(Me.tableAdditionalProduct.SCashState_InternalRefColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetSCashState_InternalRefNull()
            Me(Me.tableAdditionalProduct.SCashState_InternalRefColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsInternalRefNull() As Boolean
            Return Me.IsNull(Me.tableAdditionalProduct.InternalRefColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetInternalRefNull()
            Me(Me.tableAdditionalProduct.InternalRefColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsCashDeskCodeNull() As Boolean
            Return Me.IsNull(Me.tableAdditionalProduct.CashDeskCodeColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetCashDeskCodeNull()
            Me(Me.tableAdditionalProduct.CashDeskCodeColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsCashDeskModelCodeNull() As Boolean
            Return Me.IsNull(Me.tableAdditionalProduct.CashDeskModelCodeColumn)
        End Function
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Sub SetCashDeskModelCodeNull()
            Me(Me.tableAdditionalProduct.CashDeskModelCodeColumn) = Global.System.Convert.DBNull
        End Sub
        
        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "4.0.0.0")>  _
        Public Function IsUserCodeNull() As Boolean
            Return Me.IsNull(Me.tableAdditionalProduct.UserCodeColumn)
        End Function
        
    End Class
    
End Class
