' Tables as the server hands them back, for what the tests give the client's code to read.
Friend Module Tables

    ''' <summary>
    ''' The address columns in the order of the server's address load, which its update reads back.
    ''' </summary>
    Friend Const AddressColumns As String = "AddressType,AddLine1,AddLine2,AddLine3,AddPostCode,AddLine4,TelNo,eMail,FaxNo,Contact"

    ''' <summary>
    ''' "Name" for a text column, "Name:Int32" for others.
    ''' </summary>
    Friend Function table(ByVal columns As String, ByVal ParamArray rows As Object()()) As DataTable
        Dim dt As New DataTable("Table")
        For Each c As String In columns.Split(","c)
            Dim parts As String() = c.Split(":"c)
            dt.Columns.Add(parts(0), If(parts.Length > 1, Type.GetType("System." & parts(1)), GetType(String)))
        Next
        For Each r As Object() In rows
            dt.Rows.Add(r)
        Next
        Return dt
    End Function

End Module
