' Stand-in for the maker's GACPermission library: reads the permissions of a card from the
' access-control system (GSDControl), by the card's id or through a reader.
Imports GDevice.GDeclaration
Imports GSDControl
Imports GSDControl.IReaderPermission

Namespace GACPermission

    Public Class GGACPermission

        ''' <summary>
        ''' The permissions and owner of the card with the given id ("chip type-serial number").
        ''' </summary>
        Public Shared Function GetPermissions(ByVal companyId As String, ByVal dataCarrierId As String, ByVal checkBlocking As Boolean) As ReadPermissionData
            Return New GSDGlobal().GGSDC.ReadPermissions(dataCarrierId)
        End Function

        ''' <summary>
        ''' Reads the card on the reader: a data carrier id, or a barcode the system knows.
        ''' </summary>
        Public Shared Function ReadPermissions(ByVal reader As IReaderPermission, ByVal companyId As String, ByVal source As EPaperSource, ByVal checkBlocking As Boolean) As ReadPermissionData
            Dim id = reader.ReadDataCarrierId(source)
            If String.IsNullOrEmpty(id) Then Return New ReadPermissionData With {.ErrorStatus = "No data carrier on the reader"}
            If Not id.Contains("-") Then
                Dim carrierId As DataCarrierIdView = Nothing
                GAccessControl.ReadPermissionsBarCode(companyId, id, carrierId)
                If carrierId Is Nothing Then Return New ReadPermissionData With {.ErrorStatus = "Unknown barcode " & id}
                id = carrierId.ToString()
            End If
            Return GetPermissions(companyId, id, checkBlocking)
        End Function
    End Class

End Namespace
