''' <summary>
''' Base for the objects inside a GDT 3 record. The constructor pulls records from the shared cursor
''' and passes each to the subclass's parseInputRecord until the 8201 end field, whose value must
''' equal the counted fields.
''' </summary>
Public MustInherit Class GDTObject
    ''' <summary>
    ''' Starts at 1 to count the 8200 field that opened the object, e.g. 8200, two data fields and
    ''' 8201 give 4.
    ''' </summary>
    Public anzahlFelderImObject As Integer = 1

    Public MustOverride Function getObjectName() As String
    Protected MustOverride Sub parseInputRecord(fieldCode As String, fieldContents As String, gdtCharsetCodeUsedForParsing As System.Text.Encoding)

    Public Sub New(ByRef parseParameters As GDTFileParsingParameters)
        Dim akt As GDTRecord = Nothing

        akt = parseParameters.getNextRecord
        Dim fieldCode, fieldContents As String
        While akt IsNot Nothing
            fieldCode = akt.fieldCode
            fieldContents = akt.contents
            ' The 8201 field itself is counted before the comparison below.
            anzahlFelderImObject += 1

            If fieldCode.Equals("8201") Then
                Dim endeAnzahlFelder As Integer = Integer.Parse(fieldContents)
                If anzahlFelderImObject = endeAnzahlFelder Then
                    Exit Sub
                Else
                    Throw New GDTUserException(anzahlFelderImObject & " Felder im Objekt, " & endeAnzahlFelder & " erwartet.")
                End If
            End If

            parseInputRecord(fieldCode, fieldContents, parseParameters.getCurrentEncoding())

            akt = parseParameters.getNextRecord
        End While

        ' Running out of records before 8201 refuses the object.
        Throw New GDTUserException("Fehlendes Objektende 8201.")
    End Sub
End Class
