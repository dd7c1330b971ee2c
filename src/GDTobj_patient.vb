''' <summary>
''' Patient data. Any field code not handled here rejects the whole file.
''' </summary>
Public Class GDTobj_patient
    Inherits GDTObject

    ''' <summary>
    ''' Member values match the numeric codes accepted for field 3110, so a parsed value in range 0
    ''' to 2 converts directly.
    ''' </summary>
    Public Enum GeschlechtTyp
        Unbekannt = 0
        Maennlich = 1
        Weiblich = 2
    End Enum

    Public Patientennummer, Nachname, Namenszusatz, Vorname As String, Geburtsdatum As DateTime
    Public Geschlecht As GeschlechtTyp
    Public Strasse, PLZ, Ort, Telefon, EMail As String

    Public Overrides Function getObjectName() As String
        Return "patient"
    End Function

    Protected Overrides Sub parseInputRecord(fieldCode As String, fieldContents As String, gdtCharsetCodeUsedForParsing As System.Text.Encoding)
        ' Each recognised code fills one field. A code that occurs twice overwrites the earlier
        ' value, so the last occurrence wins. Fields whose code never appears keep their defaults.
        If fieldCode.Equals("3000") Then
            Patientennummer = fieldContents
        ElseIf fieldCode.Equals("3101") Then
            Nachname = fieldContents
        ElseIf fieldCode.Equals("3102") Then
            Vorname = fieldContents
        ElseIf fieldCode.Equals("3100") Then
            Namenszusatz = fieldContents
        ElseIf fieldCode.Equals("3103") Then
            ' The date is DDMMYYYY, e.g. "01021990" gives 1 February 1990.
            If fieldContents.Length <> 8 Then
                ' The length is checked before the Try, so a short or long value gets this
                ' length-specific message rather than the generic invalid-date one.
                Throw New GDTUserException("Geburtsdatum in Patientenobjekt hat ungültige Länge.")
            End If
            Try
                ' Impossible dates such as month 13 make DateTime throw, which is reported below
                ' as an invalid birth date.
                Geburtsdatum = New DateTime(Integer.Parse(fieldContents.Substring(4, 4)), Integer.Parse(fieldContents.Substring(2, 2)), Integer.Parse(fieldContents.Substring(0, 2)))
            Catch ex As Exception
                ' Non-digit characters also land here, because Integer.Parse throws on them; for
                ' example "0102199X" is rejected with this message.
                Throw New GDTUserException("Ungültiges Geburtsdatum """ & fieldContents & """.")
            End Try
        ElseIf fieldCode.Equals("3110") Then
            Dim geschlechtWert As Integer = 0
            Try
                ' Integer.Parse with default styles accepts surrounding whitespace and a sign, so
                ' " 2" parses as 2 and "-1" parses as -1, which the range check then rejects.
                geschlechtWert = Integer.Parse(fieldContents)
            Catch ex As Exception
                Throw New GDTUserException("Ungültiges Patientengeschlecht """ & fieldContents & """.")
            End Try
            ' Only 0 to 2 map onto GeschlechtTyp, with 0 meaning unknown.
            If geschlechtWert < 0 Or geschlechtWert > 2 Then
                ' A value such as "3" parses but lies outside 0 to 2, so it is rejected here.
                Throw New GDTUserException("Ungültiges Patientengeschlecht """ & fieldContents & """.")
            Else
                ' The range check above guarantees this conversion always yields a named
                ' GeschlechtTyp member.
                Me.Geschlecht = CType(geschlechtWert, GeschlechtTyp)
            End If
        ElseIf fieldCode.Equals("3107") Then
            Strasse = fieldContents
        ElseIf fieldCode.Equals("3112") Then
            PLZ = fieldContents
        ElseIf fieldCode.Equals("3113") Then
            Ort = fieldContents
        ElseIf fieldCode.Equals("3626") Then
            Telefon = fieldContents
        ElseIf fieldCode.Equals("3619") Then
            EMail = fieldContents
        Else
            ' The message includes the offending code so the rejected field can be located in the
            ' input.
            Throw New GDTUserException("Feld " & fieldCode & " nicht gültig im Objekt Patient.")
        End If
    End Sub

    Public Sub New(ByRef parseParameters As GDTFileParsingParameters)
        MyBase.New(parseParameters)
    End Sub
End Class
