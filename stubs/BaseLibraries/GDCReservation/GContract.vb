' Stand-in for the maker's GDCReservation library: its contracts (table GDCReservationContract of the store "GData").
Imports GBasic

Namespace GDCReservation

    Public Class GContract
        Inherits GData.GAbstractGContract
        Public PriceGroup_Code As New GBString

        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "GDCReservationContract"
            End Get
        End Property
    End Class

End Namespace
