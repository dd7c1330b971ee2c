''' <summary>
''' Holds shared constants, the GDT charset tables and delegate types. The two arrays run in
''' parallel: index 0 is a placeholder, and the GdtCharset codes 1 to 3 line up with indexes 1 to 3.
''' A name's position in GdtCharsetNames therefore selects the code page at the same position in
''' GdtCharsetEncodings, e.g. "ISO-8859-1" at index 3 gives 28591.
''' </summary>
Module Globals
    Public Const maxNumberOfLockTries As Integer = 10
    Public Const defaultLogDirectoryName As String = "GDT-Lorbevik-Logs"

    Public Const DefaultGdtCharset As Integer = GdtCharset.Codepage_437

    Public GdtCharsetNames() As String = {"(Invalid)", "ASCII", "Codepage 437", "ISO-8859-1"}
    Public GdtCharsetEncodings() As Integer = {-1, 20127, 437, 28591}

    Public Function getEncodingForGdtCharsetName(gdtCharsetName As String) As System.Text.Encoding
        Return System.Text.Encoding.GetEncoding(GdtCharsetEncodings(Array.FindIndex(GdtCharsetNames, Function(s) s.Equals(gdtCharsetName))))
    End Function

    Public Function getEncodingForGdtCharset(gdtCharsetNumber As Integer) As System.Text.Encoding
        Return System.Text.Encoding.GetEncoding(GdtCharsetEncodings(gdtCharsetNumber))
    End Function

    Public Enum GdtCharset
        ASCII = 1
        Codepage_437 = 2
        ISO_8859_1 = 3
    End Enum

    Public Delegate Sub WebServiceOutputDelegate(ByRef output As String, ByRef client As WebServiceClient)
    Public Delegate Sub WebServiceStoppedDelegate(ByRef stoppedServiceReference As WebServiceClient)
    Public Delegate Sub DirectoryOutputDelegate(ByRef output As String)
End Module
