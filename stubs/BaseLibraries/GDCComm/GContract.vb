' Stand-in for the maker's GDCComm library: its contracts (table GDCCommContract of the store "GData").
Imports GBasic

Namespace GDCComm

    Public Class GContract
        Inherits GData.GAbstractGContract
        Public PrivilegedPriceGroup As New GBString

        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "GDCCommContract"
            End Get
        End Property
    End Class

End Namespace
