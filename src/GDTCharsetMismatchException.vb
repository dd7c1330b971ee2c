''' <summary>
''' Exception that carries one integer charset code, set by its constructor.
''' </summary>
Public Class GDTCharsetMismatchException
    Inherits Exception

    Public charsetUsedInFile As Integer

    Public Sub New(charsetUsedInFile As Integer)
        Me.charsetUsedInFile = charsetUsedInFile
    End Sub

End Class
