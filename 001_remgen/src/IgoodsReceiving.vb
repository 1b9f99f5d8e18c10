''' <summary>
''' Declares one Sub, receiveOrderLines, which takes a dtDSParameters object plus UserID and userS.
''' </summary>
Public Interface IgoodsReceiving
    Sub receiveOrderLines(ByVal it As dtDSParameters, ByVal UserID As Integer, ByVal userS As String)
End Interface
