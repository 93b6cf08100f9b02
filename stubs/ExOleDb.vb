' Stand-in for the Exchange store's event interfaces (Interop.exoledb): what a store event sink
' implements and what the store hands it. The store's part, calling a sink, is StoreHost/.
Namespace Interop.exoledb

    Public Interface IExStoreEventInfo
    End Interface

    Public Interface IExStoreDispEventInfo
        ''' <summary>The ADO Record opened on the item the event is about.</summary>
        ReadOnly Property EventRecord As Object
    End Interface

    Public Interface IExStoreSyncEvents
        Sub OnSyncSave(ByVal pEventInfo As IExStoreEventInfo, ByVal bstrURLItem As String, ByVal lFlags As Integer)
        Sub OnSyncDelete(ByVal pEventInfo As IExStoreEventInfo, ByVal bstrURLItem As String, ByVal lFlags As Integer)
    End Interface

End Namespace
