Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Version 1 GDT file. Keeps every record after the 8000 and 8100 header records.
''' </summary>
Public Class GDTFileV1
    Inherits GDTFile

    ' List of parsed version 1 GDT records
    Private GDTrecords As New List(Of GDTRecord)

    ' Used character set when writing
    Private encodingToUse As Encoding = Nothing

    ' Constructor for writing GDT to new file
    Public Sub New(outputFileName As String, ByRef GDTrecords As List(Of GDTRecord))
        MyBase.New(outputFileName)
        Me.GDTrecords = GDTrecords
        ' Writing uses the configured charset, not one read from a file.
        Me.encodingToUse = Globals.getEncodingForGdtCharsetName(My.Settings.GdtCharset)
    End Sub

    ' Constructor to read GDT data from given FileStream
    Public Sub New(ByRef fs As FileStream, defaultEncodingCharsetName As String)
        ' Call base constructor
        MyBase.New(fs, defaultEncodingCharsetName)

        Dim encodingToUse As Encoding = Nothing
        Dim charsetCode As String
        Dim stringReader As StreamReader
        Dim parsedRecords As List(Of GDTRecord)

        ' Read GDT character set from file
        fs.Position = 0
        charsetCode = GDTFile.getSingleFieldContentsFromFile(fs, "9206")
        ' Without field 9206 the configured charset name handed in by parseFromFile is used.
        If Not charsetCode Is Nothing Then
            ' Parse GDT character set specification
            If Regex.IsMatch(charsetCode, "^(1|2|3)$") Then
                encodingToUse = Globals.getEncodingForGdtCharset(Integer.Parse(charsetCode))
            Else
                Throw New GDTUserException("Unbekannter Zeichensatzcode """ + charsetCode + """.")
            End If
        Else
            ' Use character set name from application configuration
            encodingToUse = Globals.getEncodingForGdtCharsetName(defaultEncodingCharsetName)
        End If

        ' By "parsing" the file a version 1 GDT file, we mean trying to "fully" read 
        ' the record set. Parse the file until EOF or throw exceptions on custom 
        ' problems. Try to read the complete record set first.
        fs.Position = 0
        stringReader = Nothing
        parsedRecords = Nothing
        Try
            stringReader = New StreamReader(fs, encodingToUse)
            parsedRecords = New List(Of GDTRecord)
            While stringReader.Peek <> -1
                parsedRecords.Add(GDTRecord.parseFrom(stringReader))
            End While
            ' Closing the reader also closes fs, which releases the exclusive lock so the caller
            ' can move or delete the file.
            stringReader.Close()
            stringReader = Nothing
            fs = Nothing
        Catch e As Exception
            If Not stringReader Is Nothing Then
                stringReader.Close()
                stringReader = Nothing
                fs = Nothing
            ElseIf Not fs Is Nothing Then
                fs.Close()
                fs = Nothing
            End If
            Throw New GDTUserException(e.Message)
        End Try

        ' Parse the whole file with parameters
        Dim params As GDTFileParsingParameters = New GDTFileParsingParameters(parsedRecords, encodingToUse)

        ' Parse mandatory GDT header fields
        Dim record1 As GDTRecord = params.getNextRecord()
        Dim fieldCode1 As String = record1.fieldCode
        Dim contents1 As String = record1.contents

        ' The first record must carry field code 8000 (Satzart).
        If String.Compare(fieldCode1, "8000") <> 0 Then
            Throw New GDTUserException("Initial field code is """ + fieldCode1 + """ instead of ""8000"".")
        End If

        ' Satzart 6302 is required unless ExplicitRequestNotRequired is set.
        If String.Compare(contents1, "6302") <> 0 And Not My.Settings.ExplicitRequestNotRequired Then
            Throw New GDTUserException("Satzart """ + contents1 + """ gefunden, nur Satzart 6302 ist implementiert.")
        End If

        record1 = params.getNextRecord()
        fieldCode1 = record1.fieldCode
        contents1 = record1.contents

        If String.Compare(fieldCode1, "8100") <> 0 Then
            Throw New GDTUserException("Keine Satzlänge 8100 gefunden.")
        End If

        Try
            ' Only checks that the 8100 value is an integer; it is not compared with the file's
            ' size.
            Integer.Parse(contents1)
        Catch e As Exception
            Throw New GDTUserException("Satzlänge """ + contents1 + """ ist keine gültige Angabe.")
        End Try

        ' Add all other GDT file records
        Me.GDTrecords = New List(Of GDTRecord)
        record1 = params.getNextRecord()
        While Not record1 Is Nothing
            Me.GDTrecords.Add(record1)
            record1 = params.getNextRecord()
        End While

    End Sub

    Public Overrides Function getMajorVersionNumber() As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Splits at the first space, e.g. "12345 Musterstadt" gives "12345" and "Musterstadt". Returns
    ''' False, leaving both outputs untouched, when there is no space, the space comes first, or
    ''' nothing follows it.
    ''' </summary>
    Private Function seperatePlzFromOrt(input As String, ByRef outputPlz As String, ByRef outputOrt As String) As Boolean
        Dim firstSpaceIndex As Integer

        If input Is Nothing Then
            Return False
        End If

        firstSpaceIndex = input.IndexOf(" "c)

        If firstSpaceIndex < 1 OrElse input.Length < firstSpaceIndex + 2 Then
            Return False
        End If

        outputPlz = input.Substring(0, firstSpaceIndex)
        outputOrt = input.Substring(firstSpaceIndex + 1)

        Return True
    End Function

    Public Overrides Function getFieldValue(ByVal fieldtype As GdtFieldType) As String
        If fieldtype = GdtFieldType.Anrede Then
            ' Sex field
            Dim sexCode As String = getGdtRecordValue("3110")
            ' Field 3110: "1" maps to Herr, "2" to Frau, anything else to Nothing.
            If String.Equals(sexCode, "1") Then
                Return "Herr"
            ElseIf String.Equals(sexCode, "2") Then
                Return "Frau"
            Else
                Return Nothing
            End If
        ElseIf fieldtype = GdtFieldType.Vorname Then
            ' First name
            Return getGdtRecordValue("3102")
        ElseIf fieldtype = GdtFieldType.Namenzusatz Then
            ' Name appendix (earlier used for "von")
            Return getGdtRecordValue("3100")
        ElseIf fieldtype = GdtFieldType.Nachname Then
            ' Last name
            Return getGdtRecordValue("3101")
        ElseIf fieldtype = GdtFieldType.Geburtsdatum Then
            ' Birthdate
            ' Input format is ddmmyyyy, output format must be d.m.yyyy to remove leading zeros.
            Try
                Dim geb As String = getGdtRecordValue("3103")
                If geb Is Nothing OrElse geb.Length < 8 Then
                    Return Nothing
                End If
                ' Leading zeros drop out through CInt, e.g. day "05" becomes 5. Characters after
                ' the eighth are ignored, and non-digits make CInt throw, which returns Nothing.
                Dim d As Integer = CInt(geb.Substring(0, 2))
                Dim m As Integer = CInt(geb.Substring(2, 2))
                Dim y As Integer = CInt(geb.Substring(4, 4))
                Return CStr(d) + "." + CStr(m) + "." + CStr(y)
            Catch e As Exception
                Return Nothing
            End Try
        ElseIf fieldtype = GdtFieldType.Strasse Then
            ' Street
            Return getGdtRecordValue("3107")
        ElseIf fieldtype = GdtFieldType.PLZ Or fieldtype = GdtFieldType.Ort Then
            ' Plz and Ort
            Dim plz As String = Nothing
            Dim ort As String = Nothing
            ' PLZ and Ort are both taken from field 3106.
            If seperatePlzFromOrt(getGdtRecordValue("3106"), plz, ort) Then
                If fieldtype = GdtFieldType.PLZ Then
                    Return plz
                Else
                    Return ort
                End If
            Else
                Return Nothing
            End If
        ElseIf fieldtype = GdtFieldType.Telefon Then
            ' Phone number
            Return Nothing
        Else
            ' EMail and any unlisted field type give Nothing.
            Return Nothing
        End If
    End Function

    ' Check if file contains a request for a new appointment
    Public Overrides Function enthaeltTerminanfrage() As Boolean
        ' With ExplicitRequestNotRequired set, every file counts as a request.
        If My.Settings.ExplicitRequestNotRequired Then
            Return True
        End If
        Dim indikationsBereich As String = getGdtRecordValue("8402")
        If (indikationsBereich Is Nothing) Then
            Return False
        Else
            ' Field 8402 must equal "Term" ignoring case; "TERM" matches, "Termin" does not.
            If String.Compare(indikationsBereich, "Term", True) = 0 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ' Searchs for first record matching the given fieldCode and returns it
    Public Function getGdtRecord(ByVal fieldCode As String) As GDTRecord
        ' Only the first record with this code is returned; later duplicates are ignored.
        For Each record As GDTRecord In Me.GDTrecords
            If record.fieldCode.Equals(fieldCode) Then
                Return record
            End If
        Next
        Return Nothing
    End Function

    ' Searchs for first record matching the given fieldCode and returns its
    ' contents.
    Public Function getGdtRecordValue(ByVal fieldCode As String) As String
        For Each record As GDTRecord In Me.GDTrecords
            If record.fieldCode.Equals(fieldCode) Then
                Return record.contents
            End If
        Next
        Return Nothing
    End Function

    ' This will make a new copy of the GDT file which includes
    ' the contents of this instance.
    Public Sub writeToFile()
        ' Requires exactly one 8100 record and overwrites its contents with the total length as
        ' five digits.
        Dim GDTRecordSatzlaenge As GDTRecord = Nothing
        Dim outFstream As FileStream
        Dim outStreamWriter As StreamWriter
        Dim length As Long = 0
        Dim lengthString As String
        Dim lengthStringLength As Integer

        For Each rec As GDTRecord In Me.GDTrecords
            If rec.fieldCode.Equals("8100") Then
                If Not GDTRecordSatzlaenge Is Nothing Then
                    Throw New Exception("Doppeltes Feld mit Code 8100.")
                End If
                GDTRecordSatzlaenge = rec
            End If
            ' Each line counts its contents plus three length digits, four code characters and
            ' CR/LF.
            length += 7 ' 3 for record length, 4 for field code
            ' The 8100 contents are replaced by the length field, which is counted below.
            If Not rec.contents Is Nothing AndAlso rec IsNot GDTRecordSatzlaenge Then
                length += rec.contents.Length
            End If
            length += 2 ' CR/LF
        Next

        If GDTRecordSatzlaenge Is Nothing Then
            Throw New Exception("Kein Record mit Code 8100 gefunden.")
        End If

        ' Widen the length field until it holds the total that includes the field itself
        lengthString = length.ToString("00000")
        lengthStringLength = length + lengthString.Length
        While lengthStringLength.ToString("00000").Length > lengthString.Length
            lengthString = lengthStringLength.ToString("00000")
            lengthStringLength = length + lengthString.Length
        End While

        GDTRecordSatzlaenge.contents = lengthStringLength.ToString("00000")

        ' Open file stream for new file
        outFstream = File.Open(Me.outputFileName, FileMode.CreateNew, FileAccess.Write)
        ' The file was opened with CreateNew, so an existing file makes File.Open throw rather
        ' than be overwritten.
        outStreamWriter = New StreamWriter(outFstream, Me.encodingToUse)

        ' Dump GDT file contents to stream
        For Each rec As GDTRecord In Me.GDTrecords
            rec.writeToStream(outStreamWriter)
        Next

        ' Close file
        outStreamWriter.Close()
        outFstream.Close()

    End Sub

End Class
