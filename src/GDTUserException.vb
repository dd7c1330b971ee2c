''' <summary>
''' Exception whose message states why a GDT file is refused.
''' </summary>
Public Class GDTUserException
    Inherits Exception

    Public Sub New(ByRef description As String)
        MyBase.New(description)
    End Sub
End Class
