''' <summary>
''' Holds one booking parsed from a tab-separated line of the service reply, along with the patient
''' numbers the client later adds to PatientenNrMatches. It writes the booking as a GDT file whose
''' text and patient number depend on how many matches were found. Only GDT version 1 output is
''' produced; with any other setting, nothing is written.
''' </summary>
Public Class WebServiceTermin
    Public TerminNr As Int64
    Public Name As String
    Public Vorname As String
    Public Strasse As String
    Public PLZ As String
    Public Ort As String
    Public Geburtsdatum As Date
    Public DatumZeit As DateTime
    Public AngelegtAm As DateTime
    Public istInternerTermin As Boolean
    Public PatientenNrMatches As List(Of Int64) = New List(Of Int64)
    Public terminArt As String = Nothing
    Public Sub New(ByVal line As String)
        ' Fields by position are number, first name, last name, street, postcode, town, birth
        ' date, appointment time, creation time, internal flag and an optional type; fewer than
        ' ten fields, or a number or time that will not parse, throws.
        Dim ss = line.Split(vbTab)

        TerminNr = Int64.Parse(ss(0))
        Name = ss(2)
        Vorname = ss(1)
        Strasse = ss(3)
        PLZ = ss(4)
        Ort = ss(5)
        ' A birth date that fails to parse stays at Date's minimum value, which later checks treat
        ' as absent.
        Date.TryParse(ss(6), Geburtsdatum)
        DatumZeit = Date.Parse(ss(7))
        AngelegtAm = Date.Parse(ss(8))
        ' Compared case-insensitively, so "True" and "TRUE" both count.
        istInternerTermin = Not IsNothing(ss(9)) AndAlso String.Compare(ss(9), "true", True) = 0
        If ss.Length > 10 AndAlso Not IsNothing(ss(10)) Then
            terminArt = ss(10)
        End If
    End Sub
    Public Sub writeGdtOutputFile(ByVal gdtOutputFilename As String)
        If My.Settings.OutputFileGdtVersion = 1 Then
            Dim outputText As String = Nothing
            Dim patientenNr As Int64 = 0

            Dim appendLine As String = " via " & IIf(istInternerTermin, "interner", "externer") & " Buchung."
            If Not IsNothing(terminArt) Then
                appendLine = appendLine & " Terminart: """ & terminArt & """."
            End If

            ' One match uses that patient with a short text. No match or several matches go to the
            ' catch-all patient, with the address or the candidates in the text; e.g. matches 5, 7
            ' and 9 give "Nr. 5, Nr. 7 oder Nr. 9".
            If PatientenNrMatches.Count = 1 Then
                outputText = "Termin am " & DatumZeit.ToString("dd.MM.yyyy") & " um " & DatumZeit.ToString("HH:mm") & appendLine
                patientenNr = PatientenNrMatches(0)
            ElseIf PatientenNrMatches.Count = 0 Then
                outputText = "Termin am " & DatumZeit.ToString("dd.MM.yyyy") & " um " & DatumZeit.ToString("HH:mm") & " für " & Vorname & " " & Name & ", " & Strasse & ", " & PLZ & " " & Ort
                If Geburtsdatum > Nothing Then
                    outputText = outputText & ", Geburtstdatum: " & Geburtsdatum.ToString("dd.MM.yyyy")
                End If
                outputText = outputText & appendLine
                patientenNr = My.Settings.CatchAllPatientennummer
            Else
                patientenNr = My.Settings.CatchAllPatientennummer
                outputText = "Termin am " & DatumZeit.ToString("dd.MM.yyyy") & " um " & DatumZeit.ToString("HH:mm") & " für Patient "
                For i = 0 To PatientenNrMatches.Count - 1
                    If i = 0 Then
                        outputText = outputText & "Nr. " & PatientenNrMatches(i)
                    ElseIf i = PatientenNrMatches.Count - 1 Then
                        outputText = outputText & " oder Nr. " & PatientenNrMatches(i)
                    Else
                        outputText = outputText & ", Nr. " & PatientenNrMatches(i)
                    End If
                Next
                outputText = outputText & appendLine
            End If

            ' A patient number of 0, as when the catch-all setting is 0, writes no file.
            If Not IsNothing(patientenNr) AndAlso patientenNr <> 0 Then
                Dim gdtRecords As List(Of GDTRecord) = New List(Of GDTRecord)
                gdtRecords.Add(New GDTRecord("8000", "6301"))
                gdtRecords.Add(New GDTRecord("8100", Nothing))
                gdtRecords.Add(New GDTRecord("3000", patientenNr.ToString()))
                gdtRecords.Add(New GDTRecord("6228", outputText))
                gdtRecords.Add(New GDTRecord("8402", "Term"))

                Dim gdtOutputFile As GDTFileV1 = New GDTFileV1(gdtOutputFilename, gdtRecords)
                gdtOutputFile.writeToFile()
            End If
        End If
    End Sub
End Class
