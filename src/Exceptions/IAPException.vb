' Declares an exception type that carries only a caller-supplied message.
Namespace Exceptions
Public Class IAPException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
End Namespace
