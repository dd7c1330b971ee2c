Imports System.IO

''' <summary>
''' Repräsentiert eine BDT-Datei.
''' </summary>
Public Class BDTFile
    Inherits GDTFile

    ''' <summary>
    ''' Records in file order. The lookups below return the first record with a given code.
    ''' </summary>
    Private GDTrecords As New List(Of GDTRecord)

    ''' <summary>
    ''' Set only by the constructor that takes an output file name; the reading constructor leaves
    ''' it Nothing.
    ''' </summary>
    Private encodingToUse As System.Text.Encoding = Nothing


    ''' <summary>
    ''' Erzeugt aus einer Liste von GDTRecords ein neues BDTFile-Objekt,
    ''' dass noch nicht in eine Datei geschrieben wurde.
    ''' <para>Die Datei kann durch Aufruf der Funktion "writeToFile()" geschrieben werden.</para>
    ''' </summary>
    ''' <param name="outputFileName">Datei, die später geschrieben wird.</param>
    ''' <param name="GDTrecords">Die zu kopierenden Satzarten.</param>
    Public Sub New(outputFileName As String, ByRef GDTrecords As List(Of GDTRecord))
        MyBase.New(outputFileName)
        ' The caller's list itself is stored, not a copy. writeToFile therefore changes the 8100
        ' record inside that same list.
        Me.GDTrecords = GDTrecords
        encodingToUse = Globals.getEncodingForGdtCharsetName(My.Settings.GdtCharset)
    End Sub


    Public Sub New(ByRef fs As System.IO.FileStream, defaultEncodingCharsetName As String)
        MyBase.New(fs, defaultEncodingCharsetName)

        ' Records in eine Liste einlesen, ohne den Inhalt zu interpretieren.

        fs.Position = 0

        Dim StrR As StreamReader = Nothing
        Dim records As List(Of GDTRecord) = Nothing
        Try

            ' The charset always comes from defaultEncodingCharsetName; no charset field in the
            ' file is consulted.
            StrR = New System.IO.StreamReader(fs, Globals.getEncodingForGdtCharsetName(defaultEncodingCharsetName))

            records = New List(Of GDTRecord)
            While StrR.Peek() <> -1

                ' Zeile einlesen.
                Dim oneRecord As GDTRecord = GDTRecord.parseFrom(StrR)

                records.Add(oneRecord)
            End While

            ' Closing the reader also closes fs. Because fs is ByRef, the caller's variable is
            ' Nothing afterwards.
            StrR.Close()
            StrR = Nothing
            fs = Nothing
        Catch ex As Exception

            ' fs is closed in either case, and the error refuses the file with its reason for the
            ' user.
            If StrR IsNot Nothing Then
                StrR.Close()
                StrR = Nothing
                fs = Nothing
            Else
                If fs IsNot Nothing Then
                    fs.Close()
                    fs = Nothing
                End If
            End If
            Throw New GDTUserException(ex.Message)

        End Try


        '--
        ' Schritt 2: Interpretieren.
        Dim myFieldParameters As GDTFileParsingParameters = New GDTFileParsingParameters(records, encodingToUse)

        Dim nextRecord As GDTRecord = myFieldParameters.getNextRecord()

        ' Daten laden
        Me.GDTrecords = New List(Of GDTRecord)

        While (nextRecord IsNot Nothing)
            Me.GDTrecords.Add(nextRecord)
            nextRecord = myFieldParameters.getNextRecord()
        End While


    End Sub

    Public Overrides Function getMajorVersionNumber() As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Splits at the first space, so "12345 Bad Tölz" gives "12345" and "Bad Tölz". Returns False
    ''' when there is no space, when the space comes first, or when nothing follows it; the outputs
    ''' are then left untouched.
    ''' </summary>
    Private Function seperatePlzFromOrt(input As String, ByRef outputPlz As String, ByRef outputOrt As String) As Boolean

        ' Nach dem ersten Leerzeichen aufteilen.
        If input Is Nothing Then
            Return False
        End If

        Dim i As Integer = input.IndexOf(" "c)
        If i < 1 OrElse input.Length < i + 2 Then
            Return False
        End If

        outputPlz = input.Substring(0, i)
        outputOrt = input.Substring(i + 1)
        Return True
    End Function

    Public Overrides Function getFieldValue(fieldtype As GdtFieldType) As String

        ' Field 3110: "1" gives Herr and "2" gives Frau. A missing, empty or any other value gives
        ' Nothing.
        If (fieldtype = GdtFieldType.Anrede) Then
            ' Falls das Geschlechts-Feld nicht existiert, null ausgeben. 
            ' Falls es existiert, den Text Herr oder Frau zurückgeben.
            Dim temp As String = getGdtRecordValue("3110")
            If (String.IsNullOrEmpty(temp)) Then
                Return Nothing
            ElseIf (temp.Equals("1")) Then
                Return "Herr"

            ElseIf (temp.Equals("2")) Then
                Return "Frau"
            Else
                Return Nothing
            End If

        ElseIf (fieldtype = GdtFieldType.Vorname) Then
            Return getGdtRecordValue("3102")

        ElseIf (fieldtype = GdtFieldType.Namenzusatz) Then
            Return getGdtRecordValue("3100")

        ElseIf (fieldtype = GdtFieldType.Nachname) Then
            Return getGdtRecordValue("3101")

        ElseIf (fieldtype = GdtFieldType.Geburtsdatum) Then
            ' Feld "3103"
            ' Format: ttmmjjjj, immer 8 Stellen.
            Try
                ' Only the first eight characters are read, as ddmmyyyy, and leading zeros are
                ' dropped: "05031980" gives "5.3.1980". Non-numeric parts make CInt throw, which
                ' yields Nothing. The values are not checked against the calendar.
                Dim tmp As String = getGdtRecordValue("3103")
                If tmp Is Nothing Then Return Nothing
                If tmp.Length < 8 Then Return Nothing

                Dim day As Integer = CInt(tmp.Substring(0, 2))
                Dim month As Integer = CInt(tmp.Substring(2, 2))
                Dim year As Integer = CInt(tmp.Substring(4, 4))

                Return day & "." & month & "." & year

            Catch ex As Exception
                Return Nothing
            End Try

        ElseIf (fieldtype = GdtFieldType.Strasse) Then
            Return getGdtRecordValue("3107")

        ElseIf fieldtype = GdtFieldType.PLZ Or fieldtype = GdtFieldType.Ort Then
            Dim outputPLZ As String = Nothing
            Dim outputOrt As String = Nothing
            ' PLZ and Ort both come from field 3106, which is parsed again on every call.
            If Not seperatePlzFromOrt(getGdtRecordValue("3106"), outputPLZ, outputOrt) Then
                Return Nothing
            End If

            If (fieldtype = GdtFieldType.PLZ) Then
                Return outputPLZ
            ElseIf (fieldtype = GdtFieldType.Ort) Then
                Return outputOrt
            End If

        ElseIf (fieldtype = GdtFieldType.EMail) Then
            Return getGdtRecordValue("3619")

        ElseIf (fieldtype = GdtFieldType.Telefon) Then
            Return getGdtRecordValue("3626")
        Else
            Return Nothing
        End If

    End Function


    ''' <summary>
    ''' Always True; no record type is checked when this file is read.
    ''' </summary>
    Public Overrides Function enthaeltTerminanfrage() As Boolean
        Return True
    End Function

    Public Function getGdtRecord(fieldCode As String) As GDTRecord

        For Each nextRecord As GDTRecord In GDTrecords
            If (nextRecord.fieldCode.Equals(fieldCode)) Then
                Return nextRecord
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Exact, case-sensitive code match. When a code appears twice, the first record wins.
    ''' </summary>
    Public Function getGdtRecordValue(fieldCode As String) As String

        For Each nextRecord As GDTRecord In GDTrecords
            If (nextRecord.fieldCode.Equals(fieldCode)) Then
                Return nextRecord.contents
            End If
        Next

        Return Nothing
    End Function


    Public Sub writeToFile()

        ' Zeichenanzahl in der Datei zählen, in Record 8100 speichern, und los geht's
        ' Vorher checken, daß es einen 8100-Record gibt!

        Dim lengthField8100 As GDTRecord = Nothing
        Dim fileSizeInChars As Long = 0

        ' Exactly one 8100 record is required. None or two throw before any file is opened.
        For Each currentRecord As GDTRecord In GDTrecords
            If currentRecord.fieldCode.Equals("8100") Then
                If lengthField8100 IsNot Nothing Then
                    Throw New Exception("Doppeltes Feld mit Code 8100.")
                Else
                    lengthField8100 = currentRecord
                End If
            End If

            ' The count assumes 7 characters per line besides the contents, plus a two-character
            ' line break. writeToStream has to produce that layout for the stored length to match.
            ' Lengths are counted in characters, not encoded bytes.
            fileSizeInChars += 7
            ' The 8100 contents are replaced by the length field, which is counted below.
            If Not currentRecord.contents Is Nothing AndAlso currentRecord IsNot lengthField8100 Then
                fileSizeInChars += currentRecord.contents.Length
            End If
            fileSizeInChars += 2 ' Zeilenumbruch.
        Next
        If lengthField8100 Is Nothing Then
            Throw New Exception("Kein Record mit Code 8100 gefunden.")
        End If

        ' In die Längenangabe muss die Längenangabe auch umfaßt sein. Bei 230+4 = 234 Zeichen geht es von 995 auf 1000-er-Anzahl über!
        Dim tmpS As String = fileSizeInChars.ToString("00000")
        Dim tmpIfLengthincludingLengthOfLengthItself As Integer = fileSizeInChars + tmpS.Length
        ' The field is five digits wide, and wider only past 99999 characters. For example, 995
        ' characters and the field give "01000".
        While (tmpIfLengthincludingLengthOfLengthItself.ToString("00000").Length > tmpS.Length)

            ' Neu berechnen:
            tmpS = tmpIfLengthincludingLengthOfLengthItself.ToString("00000")
            tmpIfLengthincludingLengthOfLengthItself = fileSizeInChars + tmpS.Length
        End While

        lengthField8100.contents = tmpIfLengthincludingLengthOfLengthItself.ToString("00000")

        ' CreateNew throws IOException if the file already exists, so an existing file is never
        ' overwritten.
        Dim fsOut As System.IO.FileStream = System.IO.File.Open(outputFileName, System.IO.FileMode.CreateNew, IO.FileAccess.Write)
        Dim StrW As StreamWriter = New System.IO.StreamWriter(fsOut, encodingToUse)

        For Each nextRecord As GDTRecord In GDTrecords
            nextRecord.writeToStream(StrW)
        Next

        StrW.Close()
        fsOut.Close()

    End Sub

End Class
