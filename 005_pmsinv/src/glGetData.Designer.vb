Partial Public Class glGetData
    Inherits System.ComponentModel.Component

End Class
