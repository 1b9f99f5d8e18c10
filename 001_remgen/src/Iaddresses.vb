' Declares address members. load and delete take a glExtTransactionsdata object, update takes a
' dtDSParameters object, and the rest take plain values. insert returns an Integer, the same type
' loadID accepts as AddressID.
Imports System.Data

Public Interface Iaddresses
    Function load(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function loadID(ByVal AddressID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub delete(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String)
    Sub update(ByVal sAd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' sourceID, AccountID and addresstypeID are three leading Integers, followed by addLine1
    ''' through contact as nine Strings in a row, so a shifted positional argument compiles.
    ''' </summary>
    Function insert(ByVal sourceID As Integer, ByVal AccountID As Integer, ByVal addresstypeID As Integer, ByVal addLine1 As String, ByVal addLine2 As String, ByVal addline3 As String, ByVal postcode As String, ByVal country As String, ByVal telno As String, ByVal email As String, ByVal FaxNo As String, ByVal contact As String, ByVal UserID As Integer, ByVal userS As String) As Integer
    Function loadList(ByVal sourceID As Integer, ByVal AdrTypeID As Integer, ByVal EntityStatusID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
End Interface
