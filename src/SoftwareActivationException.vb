''' <summary>
''' Raised when the product cannot be registered, activated or deactivated. The message is the
''' one to show the user.
''' </summary>
Public Class SoftwareActivationException
    Inherits Exception

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
End Class
