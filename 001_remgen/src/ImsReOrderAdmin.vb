' Declares planning members. InsertPln and updatePln take a dtDSParameters object, deletePln takes
' an Integer ForeCastID, Planned takes a plantWRCdata object, and commitmentsStock takes only
' UserID and userS.
Imports System.Data

Public Interface ImsReOrderAdmin
    Function itemPln(ByVal YearID As Integer, ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function Planned(ByVal oblelio As plantWRCdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub InsertPln(ByVal dtds As dtDSParameters, ByVal UserID As Integer, ByVal userS As String)
    Sub deletePln(ByVal ForeCastID As Integer, ByVal UserID As Integer, ByVal userS As String)
    Sub updatePln(ByVal dtds As dtDSParameters, ByVal UserID As Integer, ByVal userS As String)
    Function commitmentsStock(ByVal UserID As Integer, ByVal userS As String) As DataTable

End Interface
