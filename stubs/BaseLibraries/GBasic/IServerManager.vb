' Stand-in for the maker's GBasic library: IServerManager, what the online view asks of each server
' connection (the sale journal, the customer server, the stock server, the access-control server).
Namespace GBasic

    Public Interface IServerManager
        ReadOnly Property IsConnected As Boolean
        ReadOnly Property Name As String
        Function Reconnect() As Boolean
        Function TestConnection(ByVal updateStatus As Boolean) As Boolean
    End Interface

End Namespace
