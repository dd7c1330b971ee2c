''' <summary>
''' Reads a GDT 3 file into a list of typed objects and answers field and appointment-request
''' queries from them. The constructor first scans the stream for charset field 9106 to choose the
''' encoding, rewinds, and parses every line into a GDTRecord. It then checks the 8000 and 8100
''' header fields and walks the remaining records. Each 8200 field reflectively constructs an object
''' class that consumes its own records through the shared GDTFileParsingParameters cursor, until
''' 8202 closes the record. getFieldValue and enthaeltTerminanfrage look objects up by name through
''' getGdtObject, so they rely on the list the constructor filled.
''' </summary>
Public Class GDTFileV3
    Inherits GDTFile

    ''' <summary>
    ''' Filled in file order by the constructor; getGdtObject returns the first object whose name
    ''' matches, so a second object with the same name is never returned.
    ''' </summary>
    Public GDTObjects As List(Of GDTObject) = Nothing

    Public Sub New(ByRef fs As IO.FileStream, defaultEncodingCharsetName As String)
        MyBase.New(fs, defaultEncodingCharsetName)

        Dim charsetEncoding As Text.Encoding = Nothing
        ' Rewind so the 9106 scan starts from the first byte wherever the caller left the stream.
        fs.Position = 0

        Dim charsetText As String = getSingleFieldContentsFromFile(fs, "9106")
        If charsetText IsNot Nothing Then
            ' Only the codes 1, 2 and 3 pass, and they index GdtCharsetEncodings directly, e.g.
            ' "3" gives code page 28591; "01" or "4" is refused rather than falling back to the
            ' default.
            If System.Text.RegularExpressions.Regex.IsMatch(charsetText, "^(1|2|3)$") Then
                charsetEncoding = getEncodingForGdtCharset(Integer.Parse(charsetText))
            Else
                Throw New GDTUserException("Unbekannter Zeichensatzcode """ & charsetText & """.")
            End If
        Else
            ' Without a 9106 field the caller's charset name chooses the encoding; a name absent
            ' from GdtCharsetNames makes FindIndex return -1, which raises an
            ' IndexOutOfRangeException on the array access.
            charsetEncoding = getEncodingForGdtCharsetName(defaultEncodingCharsetName)
        End If

        ' The scan advanced the stream, so it is rewound again before the reader decodes the whole
        ' file.
        fs.Position = 0
        Dim sR As IO.StreamReader = Nothing
        Dim gdtRecordListe As List(Of GDTRecord) = Nothing
        Try
            sR = New IO.StreamReader(fs, charsetEncoding)
            gdtRecordListe = New List(Of GDTRecord)
            ' Peek gives -1 only at end of stream; each parseFrom call consumes one complete CR
            ' LF-terminated line, so trailing bytes without a line break fail inside parseFrom.
            While sR.Peek <> -1
                gdtRecordListe.Add(GDTRecord.parseFrom(sR))
            End While
            ' Closing the reader also closes the FileStream, and because fs is ByRef the caller's
            ' variable is cleared as well.
            sR.Close()
            sR = Nothing
            fs = Nothing
        Catch ex As Exception
            ' When the reader exists, closing it closes fs too; fs is closed directly only if the
            ' reader was never created.
            If sR IsNot Nothing Then
                sR.Close()
                sR = Nothing
                fs = Nothing
            Else
                If fs IsNot Nothing Then
                    fs.Close()
                    fs = Nothing
                End If
            End If
            ' A broken line refuses the file, with the reason for the user.
            Throw New GDTUserException(ex.Message)
        End Try

        ' paramF is the one cursor shared with every object constructor, so records an object
        ' consumes are not seen again by this loop.
        Dim paramF As New GDTFileParsingParameters(gdtRecordListe, charsetEncoding)
        Dim akt As GDTRecord = paramF.getNextRecord()
        Dim fieldCode As String = akt.fieldCode
        Dim fieldContents As String = akt.contents
        ' The first line must be field 8000, and its record type must be 6302 unless the
        ' ExplicitRequestNotRequired setting is on.
        If String.Compare(fieldCode, "8000") <> 0 Then
            Throw New GDTUserException("Initial field code is """ & fieldCode & """ instead of ""8000"".")
        End If
        If String.Compare(fieldContents, "6302") <> 0 And Not My.Settings.ExplicitRequestNotRequired Then
            Throw New GDTUserException("Satzart """ & fieldContents & """ gefunden, nur Satzart 6302 ist implementiert.")
        End If

        akt = paramF.getNextRecord()
        fieldCode = akt.fieldCode
        fieldContents = akt.contents
        If String.Compare(fieldCode, "8100") <> 0 Then
            Throw New GDTUserException("Keine Satzlänge 8100 gefunden.")
        End If
        ' The 8100 value is only checked to be an integer and is not compared with the real record
        ' length.
        Try
            Integer.Parse(fieldContents)
        Catch ex As Exception
            Throw New GDTUserException("Satzlänge """ & fieldContents & """ ist keine gültige Angabe.")
        End Try

        GDTObjects = New List(Of GDTObject)
        akt = paramF.getNextRecord()
        ' Ends either by Exit While at 8202, leaving akt on that record, or by running out of
        ' records, leaving akt Nothing.
        While akt IsNot Nothing
            fieldCode = akt.fieldCode
            fieldContents = akt.contents
            If fieldCode.Equals("8200") Then
                Dim objekttyp As Type
                Try
                    ' The type name is built from the field contents, e.g. "Obj_Patient" gives
                    ' CaltaRio.GDTobj_patient.
                    objekttyp = Type.GetType(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Namespace & ".GDT" & fieldContents.ToLower())
                Catch ex As Exception
                    MsgBox(ex.Message)
                    Throw New GDTUserException("Unbekanntes Objekt """ & fieldContents & """.")
                End Try
                ' Type.GetType returns Nothing for a name it cannot resolve instead of throwing,
                ' so this check is needed besides the Catch.
                If objekttyp Is Nothing Then
                    Throw New GDTUserException("Unbekanntes Objekt """ & fieldContents & """.")
                Else
                    ' Every object class must offer a constructor taking GDTFileParsingParameters
                    ' ByRef, the same signature as GDTObject.New.
                    Dim types() As Type = {GetType(GDTFileParsingParameters).MakeByRefType()}
                    Dim cTor = objekttyp.GetConstructor(types)
                    If cTor Is Nothing Then
                        Throw New GDTUserException("Internal error, could not find constructor.")
                    Else
                        Try
                            ' The constructor advances the shared cursor past the object's own
                            ' 8201 field, so the next record read here follows the object.
                            Dim gdtObj As GDTObject = CType(cTor.Invoke(New Object() {paramF}), GDTObject)
                            GDTObjects.Add(gdtObj)
                        Catch ex As Reflection.TargetInvocationException
                            ' Unwrapping lets the GDTUserException thrown while the object parsed
                            ' reach the caller with its own message.
                            Throw ex.InnerException
                        End Try
                    End If
                End If
            ElseIf fieldCode.Equals("8202") Then
                Dim anzahlFelder As Integer = 0
                Try
                    anzahlFelder = Integer.Parse(fieldContents)
                Catch ex As Exception
                    Throw New GDTUserException("Ungültige Feldanzahl """ & fieldContents & """.")
                End Try
                ' The 8202 value states the total field count and is compared with the cursor's
                ' row index after the 8202 record itself has been read.
                If anzahlFelder = paramF.getCurrentRowIndex() Then
                    Exit While
                Else
                    Throw New GDTUserException("Vorgegebene Feldzahl " & anzahlFelder & " stimmt nicht mit echter Anzahl " & paramF.getCurrentRowIndex() & " überein.")
                End If
            Else
                ' Between objects only 8200 (new object) or 8202 (end of record) is allowed.
                Throw New GDTUserException("Feld " & fieldCode & " statt neuem Objekt oder Satzende gefunden.")
            End If
            akt = paramF.getNextRecord()
        End While

        ' akt is Nothing here only when the records ran out before an 8202 field.
        If akt Is Nothing Then
            Throw New GDTUserException("Satzendefeld 8202 fehlt am Ende der Datei.")
        End If
    End Sub


    Public Overrides Function getMajorVersionNumber() As Integer
        Return 3
    End Function

    Public Overrides Function getFieldValue(fieldtype As GDTFile.GdtFieldType) As String
        ' CType raises an exception if the object named "patient" is of another class, and passes
        ' Nothing through unchanged.
        Dim patient As GDTobj_patient = CType(getGdtObject("patient"), GDTobj_patient)
        ' A file without a patient object supplies no field.
        If patient Is Nothing Then
            Return Nothing
        End If

        If fieldtype = GdtFieldType.Anrede Then
            ' Any other sex value yields no salutation.
            If patient.Geschlecht = GDTobj_patient.GeschlechtTyp.Maennlich Then
                Return "Herr"
            ElseIf patient.Geschlecht = GDTobj_patient.GeschlechtTyp.Weiblich Then
                Return "Frau"
            Else
                Return Nothing
            End If
        ElseIf fieldtype = GdtFieldType.Vorname Then
            Return patient.Vorname
        ElseIf fieldtype = GdtFieldType.Namenzusatz Then
            Return patient.Namenszusatz
        ElseIf fieldtype = GdtFieldType.Nachname Then
            Return patient.Nachname
        ElseIf fieldtype = GdtFieldType.Geburtsdatum Then
            ' Without leading zeros, as GDTFileV1 and GDTFileV2 give it, e.g. 5.3.1980.
            Return If(patient.Geburtsdatum = Nothing, Nothing, patient.Geburtsdatum.ToString("d.M.yyyy"))
        ElseIf fieldtype = GdtFieldType.Strasse Then
            Return patient.Strasse
        ElseIf fieldtype = GdtFieldType.PLZ Then
            Return patient.PLZ
        ElseIf fieldtype = GdtFieldType.Ort Then
            Return patient.Ort
        ElseIf fieldtype = GdtFieldType.Telefon Then
            Return patient.Telefon
        ElseIf fieldtype = GdtFieldType.EMail Then
            Return patient.EMail
        Else
            ' Field types without a mapping yield Nothing.
            Return Nothing
        End If
    End Function

    Public Overrides Function enthaeltTerminanfrage() As Boolean
        ' With this setting every file counts as a request, even one without a terminanfrage
        ' object.
        If My.Settings.ExplicitRequestNotRequired Then
            Return True
        End If
        Dim terminanfrage As GDTobj_terminanfrage = CType(getGdtObject("terminanfrage"), GDTobj_terminanfrage)
        If terminanfrage IsNot Nothing Then
            Return terminanfrage.enthaeltTerminAnfrage()
        Else
            Return False
        End If
    End Function

    Public Function getGdtObject(objectName As String) As GDTObject
        ' Linear scan comparing names case-sensitively.
        For Each obj As GDTObject In GDTObjects
            If obj.getObjectName.Equals(objectName) Then
                Return obj
            End If
        Next
        Return Nothing
    End Function
End Class
