' Stand-in for the maker's GDCRide library: its contracts (table GDCRideContract of the store "GData").
Imports GBasic

Namespace GDCRide

    Public Class GContract
        Inherits GData.GAbstractGContract
        Public PrivilegedPriceGroup As New GBString

        Protected Overrides ReadOnly Property TableName As String
            Get
                Return "GDCRideContract"
            End Get
        End Property
    End Class

End Namespace
