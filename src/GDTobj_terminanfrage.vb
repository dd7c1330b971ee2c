''' <summary>
''' Appointment-request object that accepts only field 4200, whose presence alone marks the request
''' while its contents are ignored. enthaeltTerminAnfrage reports whether such a field was seen.
''' </summary>
Public Class GDTobj_terminanfrage
    Inherits GDTObject

    ''' <summary>
    ''' Stays False when the object held no 4200 field.
    ''' </summary>
    Private terminAnfrageGefunden As Boolean

    Public Overrides Function getObjectName() As String
        Return "terminanfrage"
    End Function

    Protected Overrides Sub parseInputRecord(fieldCode As String, fieldContents As String, gdtCharsetCodeUsedForParsing As System.Text.Encoding)
        If fieldCode.Equals("4200") Then
            terminAnfrageGefunden = True
        Else
            Throw New GDTUserException("Feld """ & fieldCode & " nicht gültig im Object Terminanfrage.")
        End If
    End Sub

    Public Sub New(ByRef parseParameters As GDTFileParsingParameters)
        MyBase.New(parseParameters)
    End Sub

    Public Function enthaeltTerminAnfrage() As Boolean
        Return terminAnfrageGefunden
    End Function
End Class
