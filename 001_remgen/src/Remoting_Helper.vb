''' <summary>
''' Declares an empty class; it holds no fields, methods or state.
''' </summary>
Class Remoting_Helper

End Class
