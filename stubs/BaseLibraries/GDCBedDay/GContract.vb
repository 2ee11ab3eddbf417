' Stand-in for the maker's GDCBedDay library: its contracts (table GDCBedDayContract of the store "GData").
Imports GBasic

Namespace GDCBedDay

    Public Class GContract
        Inherits GData.GAbstractGContract
        Public PriceGroup_Code As New GBString

        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "GDCBedDayContract"
            End Get
        End Property
    End Class

End Namespace
