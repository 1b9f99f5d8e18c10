''' <summary>
''' Declares members keyed by String identifiers, WorkOrderID and JobNo, rather than by Integers.
''' Reads return a DataTable or DataSet and writes are Subs. Several writes take quantities as
''' Integers next to String item and location values.
''' </summary>
Public Interface IplanningUpdates
    ''' <summary>
    ''' WorkOrderID, JobNo and ItemNumber are three adjacent Strings, followed by the Integer
    ''' UseQty.
    ''' </summary>
    Sub saFunction(ByVal WorkOrderID As String, ByVal JobNo As String, ByVal ItemNumber As String, ByVal UseQty As Integer, ByVal UserID As Integer, ByVal UserS As String)
    Function loadStockOrderAllocations(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub StockOrderAllocationsupdate(ByVal JobNo As String, ByVal StockOrder As String, ByVal UserID As Integer, ByVal userS As String)

    Function loadCurrentWorkOrderIndex(ByVal UserID As Integer, ByVal userS As String) As DataSet
    ''' <summary>
    ''' loadCurrentWorkOrderIndex takes only UserID and userS, whereas the archived index takes a
    ''' glExtTransactionsdata object.
    ''' </summary>
    Function loadArchivedWorkOrderIndex(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function loadWorkOrderLines(ByVal WorkOrderID As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub deleteWorkOrderLine(ByVal JobNo As String, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' WorkOrderAckDateupdate and WorkOrderLineDateupdate share one signature around a plantWRCdata
    ''' object, so the compiler cannot flag a call made to the wrong one.
    ''' </summary>
    Sub WorkOrderAckDateupdate(ByVal oblelio As plantWRCdata, ByVal UserID As Integer, ByVal userS As String)
    Sub WorkOrderStatusIDupdate(ByVal JobNo As String, ByVal StatusID As Integer, ByVal UserID As Integer, ByVal userS As String)
    Sub WorkOrderLineDateupdate(ByVal oblelio As plantWRCdata, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' StoreLocation sits between Qtycomplete and three trailing Integers, TransactionTypeID, rqQty
    ''' and rjTypeID, which a positional call can reorder without error.
    ''' </summary>
    Sub operationsWIPcompletefinalupdate(ByVal JobNo As String, ByVal ItemNumber As String, ByVal Qtycomplete As Integer, ByVal StoreLocation As String, ByVal TransactionTypeID As Integer, ByVal rqQty As Integer, ByVal rjTypeID As Integer, ByVal UserID As Integer, ByVal UserS As String)
    ''' <summary>
    ''' ItemNumber and ParentItem are both Strings, separated by the Integer OrderQty.
    ''' </summary>
    Sub AddItemToAssemblyOrder(ByVal AccountID As Integer, ByVal WorkOrderID As String, ByVal ItemNumber As String, ByVal OrderQty As Integer, ByVal ParentItem As String, ByVal UserID As Integer, ByVal UserS As String)
    Sub JobNoUpdateBuildBuy(ByVal JobNo As String, ByVal BuildBuy As Integer, ByVal UserID As Integer, ByVal UserS As String)
    Function loadWorkOrderSubAssembly(ByVal ItemNumber As String, ByVal OrderQty As Integer, ByVal UserID As Integer, ByVal UserS As String) As DataTable
    Function loadJobNoDetails(ByVal JobNo As String, ByVal UserID As Integer, ByVal UserS As String) As DataTable
End Interface
