''' <summary>
''' Declares two members around itemLinksdata. load both takes and returns that type, while
''' insertDelete is a Sub.
''' </summary>
Public Interface IItemSimilarLinked
    Function load(ByVal itemLinksdata As itemLinksdata, ByVal UserID As Integer, ByVal userS As String) As itemLinksdata
    Sub insertDelete(ByVal itemLinksdata As itemLinksdata, ByVal UserID As Integer, ByVal userS As String)
End Interface
