''' <summary>
''' Declares the WaitForm class with an empty body.
''' </summary>
Public Class WaitForm

End Class
