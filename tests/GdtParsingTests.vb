''' <summary>
''' The rules the upload job rests on, through GDTFile.parseFromFile as DirectoryWatcher calls it.
''' </summary>
Public Class GdtParsingTests

    ''' <summary>
    ''' xUnit creates a new instance for every test, so each test starts from default settings and
    ''' needs no cleanup after changing Settings.
    ''' </summary>
    Public Sub New()
        ResetSettings()
    End Sub

    ''' <summary>
    ''' Writes the bytes under the given name into a fresh folder, because the name takes part in
    ''' choosing the parser (pat.bdt gives a BDTFile), then parses the file as the watcher does.
    ''' </summary>
    Private Function Parse(name As String, content As Byte()) As GDTFile
        Dim gdtPath = Path.Combine(NewTempDirectory(), name)
        File.WriteAllBytes(gdtPath, content)
        Return GDTFile.parseFromFile(New FileInfo(gdtPath))
    End Function

    ''' <summary>
    ''' Returns the message of the GDTUserException that parsing throws; no exception, or one of
    ''' another type, fails the test.
    ''' </summary>
    Private Function ParseError(name As String, content As Byte()) As String
        Return Assert.Throws(Of GDTUserException)(Sub() Parse(name, content)).Message
    End Function

    <Fact>
    Public Sub VersionComesFromField9218()
        ' A file without a version field is read as version 2, like one whose field holds 02.10,
        ' while 1.00 gives version 1.
        Assert.IsType(Of GDTFileV2)(Parse("TLGPVS.GDT", GdtBytes(Cp437, "80006302", "810000000", "3101Meier")))
        Assert.IsType(Of GDTFileV2)(Parse("TLGPVS.GDT", GdtBytes(Cp437, "80006302", "810000000", "921802.10")))
        Assert.IsType(Of GDTFileV1)(Parse("TLGPVS.GDT", GdtBytes(Cp437, "80006302", "810000000", "92181.00")))
        Assert.Equal("Unsupported GDT file version 0.", ParseError("TLGPVS.GDT", GdtBytes(Cp437, "80006302", "810000000", "921804.00")))
        ' pat.bdt is read as BDT whatever it holds.
        Assert.IsType(Of BDTFile)(Parse("pat.bdt", GdtBytes(Cp437, "80006100", "810000000", "921803.00")))
    End Sub

    ''' <summary>
    ''' These lines are written by hand, not with GdtBytes: the three-digit prefix counts every
    ''' character of the line, CR LF included, so "0148100000" plus CR LF is 12 characters against a
    ''' declared 14.
    ''' </summary>
    <Theory>
    <InlineData("01380006302" & vbCrLf & "0148100000" & vbCrLf, "Invalid line length 14, 12 chars found.")>
    <InlineData("01380006302" & vbLf, "Linefeed without Carriage return.")>
    <InlineData("01380006302" & vbCr & "X", "No Linefeed following carriage return.")>
    Public Sub EveryLineNeedsItsLengthAndCrLf(content As String, message As String)
        Assert.Equal(message, ParseError("TLGPVS.GDT", Cp437.GetBytes(content)))
    End Sub

    <Theory>
    <InlineData("TLGPVS.GDT", "80006302,810000000,92181.00,92062")>
    <InlineData("TLGPVS.GDT", "80006302,810000000,921802.10,92062")>
    <InlineData("TLGPVS.GDT", "80006302,810000000,8200Obj_Kopfdaten,92183.00,91062")>
    <InlineData("pat.bdt", "80006100,810000000,3101Huber")>
    Public Sub ABrokenLineAfterVersionAndCharsetRefusesTheFile(name As String, fieldsBefore As String)
        ' The appended line "0203102Karl" plus CR LF has 13 characters but declares 20; whatever
        ' header fields come before it, in GDT 1, 2, 3 or BDT, the same length check refuses the
        ' file.
        Dim content = GdtBytes(Cp437, fieldsBefore.Split(","c)).Concat(Cp437.GetBytes("0203102Karl" & vbCrLf)).ToArray()
        Assert.Equal("Invalid line length 20, 13 chars found.", ParseError(name, content))
    End Sub

    <Theory>
    <InlineData("921804.00")>
    <InlineData("92067")>
    Public Sub ARefusedFileIsNotLeftOpen(field As String)
        Dim gdtPath = Path.Combine(NewTempDirectory(), "TLGPVS.GDT")
        File.WriteAllBytes(gdtPath, GdtBytes(Cp437, "80006302", "810000000", field))
        ' The exclusive open below succeeds only when no handle to the file remains, so a refused
        ' parse must close the file.
        Assert.Throws(Of GDTUserException)(Function() GDTFile.parseFromFile(New FileInfo(gdtPath)))
        ' The next scan opens it just as parseFromFile does.
        File.Open(gdtPath, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
    End Sub

    <Fact>
    Public Sub OnlySatzart6302IsARequestUnlessExplicitRequestIsNotRequired()
        Dim satzart6301 = GdtBytes(Cp437, "80006301", "810000000", "92181.00", "3101Meier")
        ' By default the Satzart alone decides, and 6301 is refused at parse time, not later as a
        ' file without a request.
        Assert.Equal("Satzart ""6301"" gefunden, nur Satzart 6302 ist implementiert.", ParseError("TLGPVS.GDT", satzart6301))

        Settings.ExplicitRequestNotRequired = True
        Assert.True(Parse("TLGPVS.GDT", satzart6301).enthaeltTerminanfrage())
    End Sub

    <Theory>
    <InlineData("8402TERM", True)>
    <InlineData("8402Termin", False)>
    <InlineData("3102Karl", False)>
    Public Sub Gdt1NeedsIndikationsbereichTerm(field As String, isRequest As Boolean)
        ' In a version 1 file a request needs field 8402 with the value TERM; a longer value such
        ' as Termin, or no 8402 at all, gives no request.
        Dim gdt = Parse("TLGPVS.GDT", GdtBytes(Cp437, "80006302", "810000000", "92181.00", "3101Meier", field))
        Assert.Equal(isRequest, gdt.enthaeltTerminanfrage())
    End Sub

    <Fact>
    Public Sub CharsetComesFromTheFileUnlessIgnored()
        Settings.GdtCharset = "ISO-8859-1"
        Dim latin1 = Text.Encoding.GetEncoding(28591)
        ' The file's own field 92062 decides how this Cp437 file is decoded and overrides the
        ' ISO-8859-1 setting.
        Dim cp437File = GdtBytes(Cp437, "80006302", "810000000", "92062", "3102Jürgen")
        Assert.Equal("Jürgen", Parse("TLGPVS.GDT", cp437File).getFieldValue(GDTFile.GdtFieldType.Vorname))
        ' Without that field the GdtCharset setting is used, so Latin-1 bytes read back correctly.
        Assert.Equal("Jürgen", Parse("TLGPVS.GDT", GdtBytes(latin1, "80006302", "810000000", "3102Jürgen")).getFieldValue(GDTFile.GdtFieldType.Vorname))
        Assert.Equal("Unbekannter Zeichensatzcode ""7"".", ParseError("TLGPVS.GDT", GdtBytes(Cp437, "80006302", "810000000", "92067")))

        Settings.IgnoreFileCharset = True
        ' When the file's field is ignored, the Cp437 byte for ü, 0x81, is read as Latin-1 and
        ' becomes U+0081.
        Assert.Equal("J" & ChrW(&H81) & "rgen", Parse("TLGPVS.GDT", cp437File).getFieldValue(GDTFile.GdtFieldType.Vorname))
    End Sub

    <Theory>
    <InlineData("82017", "Obj_Patient", "820212", "6 Felder im Objekt, 7 erwartet.")>
    <InlineData("82016", "Obj_Patient", "820211", "Vorgegebene Feldzahl 11 stimmt nicht mit echter Anzahl 12 überein.")>
    <InlineData("82016", "Obj_Termin", "820212", "Unbekanntes Objekt ""Obj_Termin"".")>
    <InlineData("82016", "Obj_Patient", "3101Meier", "Feld 3101 statt neuem Objekt oder Satzende gefunden.")>
    Public Sub Gdt3ObjectsAndRecordCountFieldsMustMatch(kopfdatenEnde As String, objekt As String, satzEnde As String, message As String)
        ' Each object ends with 8201, which holds the count of its lines with 8200 and 8201
        ' included, so the header has 6. The closing 8202 counts every line of the record, itself
        ' included: 2 + 6 + 3 + 1 = 12.
        Assert.Equal(message, ParseError("TLGPVS.GDT", GdtBytes(Cp437, "80006302", "810000000",
            "8200Obj_Kopfdaten", "92183.00", "91062", "8315TLG", "8316PVS", kopfdatenEnde,
            "8200" & objekt, "3101Meier", "82013", satzEnde)))
    End Sub

    <Theory>
    <InlineData("310610115 Berlin", "10115", "Berlin")>
    <InlineData("3106Berlin", Nothing, Nothing)>
    Public Sub PlzAndOrtAreSplitFrom3106(field As String, plz As String, ort As String)
        ' A value is split at its first space into PLZ and Ort, so "Bad Tölz" in UploadTests keeps
        ' its space. A value with no space leaves both Nothing.
        Dim gdt = Parse("TLGPVS.GDT", GdtBytes(Cp437, "80006302", "810000000", "92181.00", field))
        Assert.Equal(plz, gdt.getFieldValue(GDTFile.GdtFieldType.PLZ))
        Assert.Equal(ort, gdt.getFieldValue(GDTFile.GdtFieldType.Ort))
    End Sub

End Class
