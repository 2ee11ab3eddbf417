' Stand-in for the maker's GDCBlock library: its contracts (table GDCBlockContract of the store "GData").
Imports GBasic

Namespace GDCBlock

    Public Class GContract
        Inherits GData.GAbstractGContract
        Public PrivilegedPriceGroup As New GBString

        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "GDCBlockContract"
            End Get
        End Property
    End Class

End Namespace
