Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>
''' Base of the GDT readers. parseFromFile picks the subclass by file extension or field 9218. Each
''' subclass needs a constructor taking (ByRef FileStream, String) so it can be found by reflection.
''' </summary>
Public MustInherit Class GDTFile

    Public Enum GdtFieldType
        Anrede = 1
        Vorname = 2
        Nachname = 3
        Geburtsdatum = 4
        Strasse = 5
        PLZ = 6
        Ort = 7
        Telefon = 8
        EMail = 9
        Namenzusatz = 10
    End Enum

    Public outputFileName As String = Nothing

    ' Must return the major version number of the GDT file, e.g. "1" for version 1.1
    Public MustOverride Function getMajorVersionNumber() As Integer

    ' Must return true of the GDT file contains a request for a new appointment
    Public MustOverride Function enthaeltTerminanfrage() As Boolean

    ' Must return the value of the given field, or nothing if the field cannot be found. 
    ' Date fields must be returned in dd.mm.yyyy, the name component must be returned as
    ' part of the last name value.
    Public MustOverride Function getFieldValue(ByVal fieldtype As GdtFieldType) As String

    ' Constructor to read GDT data from given FileStream
    Public Sub New(ByRef fs As FileStream, defaultEncodingCharsetName As String)
        ' Reads nothing; parsing is left to the subclass constructor.
    End Sub

    ' Constructor for writing GDT to new file
    Public Sub New(outputFileName As String)
        Me.outputFileName = outputFileName
    End Sub

    ' Tries to read single field with given fieldCodeToFind from
    ' given FileStream. Fieldcode and content will always be 7-bit 
    ' ASCII characters, therefore we do not care about the GDT character 
    ' set here.
    Protected Shared Function getSingleFieldContentsFromFile(
          ByRef fs As FileStream, fieldCodeToFind As String) As String

        Dim record As GDTRecord
        Dim stringReader As StreamReader

        ' Field codes are exactly four digits, e.g. "9218".
        If fieldCodeToFind Is Nothing Then
            Throw New Exception("Fieldcode to find must not be empty.")
        End If
        If Not Regex.IsMatch(fieldCodeToFind, "^[0-9]{4}$") Then
            Throw New Exception("Fieldcodes must contains 4 digits only.")
        End If

        ' Position file stream at start
        fs.Position = 0

        ' Get a StreamReader and read file record by record
        stringReader = New StreamReader(fs)

        ' Returns the first matching record, or Nothing at end of file. The reader is not closed,
        ' because closing it would also close fs, which callers go on using.
        While (stringReader.Peek() <> -1)
            record = GDTRecord.parseFrom(stringReader)
            If record.fieldCode.Equals(fieldCodeToFind) Then
                Return record.contents
            End If
        End While

        ' We could parse the whole file, but did not find the record we are looking for
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns Nothing if the file cannot be opened exclusively within ten tries. Throws
    ''' GDTUserException for an unsupported version.
    ''' </summary>
    Public Shared Function parseFromFile(filename As FileSystemInfo) As GDTFile
        Dim fs As FileStream = Nothing
        Dim waitCnt As Integer = 0
        Dim gdtFileClassType As Type
        Dim gdtFileConstructor As ConstructorInfo
        Dim constructorArgumentsTypes As Type()
        Dim versionOfThisGdtFile As Integer
        Dim versionString As String

        ' Open file stream. Wait at most 10 seconds for file write locks to vanish.
        Do
            Try
                ' FileShare.None fails while the writer still holds the file open, so each failure
                ' waits one second and retries.
                fs = File.Open(filename.FullName, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Catch e As Exception
                Thread.Sleep(1000)
                waitCnt = waitCnt + 1
            End Try
        Loop Until (Not IsNothing(fs)) Or waitCnt = maxNumberOfLockTries

        ' 10 seconds elapsed
        If waitCnt = maxNumberOfLockTries Then
            ' About ten seconds have passed; the file stays in the directory for a later scan.
            Return Nothing
        End If

        Try
            ' Find out the GDT file version and select the class encapsulating that version, 
            ' call the constructor to parse its file contents. Throw exceptions if we can't
            ' find the correct class because of an invalid version number in the file.
            gdtFileClassType = Nothing

            ' A ".bdt" extension, in any letter case, selects BDTFile without reading field 9218.
            If Not String.IsNullOrEmpty(filename.Extension) AndAlso String.Compare(filename.Extension, ".BDT", True) = 0 Then

                gdtFileClassType = Type.GetType(MethodBase.GetCurrentMethod.DeclaringType.Namespace + ".BDTFile")

            Else

                versionString = GDTFile.getSingleFieldContentsFromFile(fs, "9218")

                versionOfThisGdtFile = 0

                ' A missing or empty version field counts as version 2. "02.10", "2.10", "210" and
                ' "0210" all give 2. Any other form leaves 0 and is rejected below.
                If IsNothing(versionString) OrElse versionString.Length = 0 Then
                    versionOfThisGdtFile = 2
                ElseIf Regex.IsMatch(versionString, "^0?1\.?[0-9]{2}$") Then
                    versionOfThisGdtFile = 1
                ElseIf Regex.IsMatch(versionString, "^0?2\.?[0-9]{2}$") Then
                    versionOfThisGdtFile = 2
                ElseIf Regex.IsMatch(versionString, "^0?3\.?[0-9]{2}$") Then
                    versionOfThisGdtFile = 3
                End If

                If versionOfThisGdtFile < 1 Or versionOfThisGdtFile > 3 Then
                    Throw New GDTUserException("Unsupported GDT file version " + CStr(versionOfThisGdtFile) + ".")
                End If

                ' Use reflection to select and parse this file by calling
                ' the two-arg constructor
                Try
                    gdtFileClassType = Type.GetType(MethodBase.GetCurrentMethod.DeclaringType.Namespace + ".GDTFileV" + CStr(versionOfThisGdtFile))
                Catch e As Exception
                    MsgBox(e.Message)
                    Throw New GDTUserException("Klasse GDTFileV" + CStr(versionOfThisGdtFile) + " nicht gefunden.")
                End Try

            End If

            If gdtFileClassType Is Nothing Then
                Throw New GDTUserException("Typ für Datei " + filename.Name + " nicht gefunden.")
            End If

            ' Prepare constructor call
            constructorArgumentsTypes = {GetType(FileStream).MakeByRefType, GetType(String)}
            ' The lookup asks for a ByRef FileStream, so a subclass constructor taking the stream
            ' ByVal would not be found.
            gdtFileConstructor = gdtFileClassType.GetConstructor(constructorArgumentsTypes)

            If gdtFileConstructor Is Nothing Then
                Throw New GDTUserException("Internal error, could not find constructor.")
            End If

            ' Create object
            Try
                ' The configured charset is only the default for files that do not declare their own
                ' charset.
                Return gdtFileConstructor.Invoke(New Object() {fs, My.Settings.GdtCharset})
            Catch e As TargetInvocationException
                ' Unwrapping lets a GDTUserException from the subclass constructor reach
                ' evaluateGdtFile's handler.
                Throw e.InnerException
            End Try
        Catch
            ' A refused file must not stay locked, or later scans could neither read nor move it.
            fs.Close()
            Throw
        End Try

    End Function

End Class
