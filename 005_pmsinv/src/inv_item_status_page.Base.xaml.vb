Imports System.Windows.Controls
Imports System.Data.SqlClient


Partial Public Class inv_item_status_page

    Inherits Page

End Class
