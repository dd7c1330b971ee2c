''' <summary>
''' Header object of a GDT 3 record that keeps the version from 9218 and the receiver and sender IDs
''' from 8315 and 8316. Field 9106 is accepted without storing, as the charset was applied when the
''' file was decoded, and any other field refuses the object.
''' </summary>
Public Class GDTobj_kopfdaten
    Inherits GDTObject

    Public GdtMajorVersion As Integer
    Public GdtMinorVersion As Integer
    Public GdtReceiverId As String
    Public GdtSenderId As String

    Public Overrides Function getObjectName() As String
        Return "kopfdaten"
    End Function

    Protected Overrides Sub parseInputRecord(fieldCode As String, fieldContents As String, gdtCharsetCodeUsedForParsing As System.Text.Encoding)
        If fieldCode.Equals("9218") Then
            ' Exactly one dot is required, e.g. "3.5" gives major 3 and minor 5, while "3" or
            ' "3.0.1" is refused.
            Dim parts() As String = fieldContents.Split(New Char() {"."c})
            If parts.Count <> 2 Then
                Throw New GDTUserException("Versionsnummer-Feld 9218 hat falsches Format.")
            End If
            Try
                GdtMajorVersion = Integer.Parse(parts(0))
                GdtMinorVersion = Integer.Parse(parts(1))
            Catch ex As Exception
                Throw New GDTUserException("Ungültiges Versionsnummernformat.")
            End Try
            ' Only the major number is checked; any minor number with major 3 or above passes.
            If GdtMajorVersion < 3 Then
                Throw New GDTUserException("Versionen vor 3.00 werden nicht unterstützt.")
            End If
        ElseIf fieldCode.Equals("8315") Then
            GdtReceiverId = fieldContents
        ElseIf fieldCode.Equals("8316") Then
            GdtSenderId = fieldContents
        ElseIf fieldCode.Equals("9106") Then
        Else
            Throw New GDTUserException("Feld """ & fieldCode & " nicht gültig im Object Kopfdaten.")
        End If
    End Sub

    Public Sub New(ByRef parseParameters As GDTFileParsingParameters)
        MyBase.New(parseParameters)
    End Sub
End Class
