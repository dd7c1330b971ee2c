' Reads and writes single GDT lines made of a three-digit length, a four-character field code, the
' contents and CR LF. parseFrom reads character by character through readNextChar, splits code
' from contents by position and checks the stated length against the characters counted, line
' break included. writeToStream produces the same layout.
Imports System.IO

Public Class GDTRecord
    Public fieldCode, contents As String

    Public Sub New(ByRef fieldCode As String, ByRef contents As String)
        Me.fieldCode = fieldCode
        Me.contents = contents
    End Sub

    Private Shared Function readNextChar(ByRef inputStream As StreamReader) As Char
        Dim c As Integer = inputStream.Read()
        If c = -1 Then
            Throw New GDTUserException("Unexpected end of file while parsing GTD record.")
        End If
        ' Control characters other than CR and LF, tab among them, are refused.
        If c < 32 And Not c = 10 And Not c = 13 Then
            Throw New GDTUserException("Invalid input char in GDT file.")
        End If
        Return Convert.ToChar(c)
    End Function

    Public Shared Function parseFrom(ByRef inputStream As StreamReader) As GDTRecord
        ' The length counts the whole line including CR LF, e.g. "013" + "8000" + "6302" + CR LF
        ' is 3 + 4 + 4 + 2 = 13.
        Dim tempLaenge As Integer = Integer.Parse(readNextChar(inputStream) & readNextChar(inputStream) & readNextChar(inputStream))
        Dim sb1 As New Text.StringBuilder(), sb2 As New Text.StringBuilder()
        Dim countChars As Integer = 3

        Dim akt As Char
        Do
            akt = readNextChar(inputStream)
            countChars = countChars + 1
            If akt = vbCr Then
                akt = readNextChar(inputStream)
                countChars = countChars + 1
                If akt = vbLf Then
                    Exit Do
                Else
                    Throw New GDTUserException("No Linefeed following carriage return.")
                End If
            ElseIf akt = vbLf Then
                Throw New GDTUserException("Linefeed without Carriage return.")
            End If

            ' Characters 4 to 7 form the field code and the rest the contents; a line shorter than
            ' 7 characters gives a short code and empty contents.
            If countChars <= 7 Then
                sb1.Append(akt)
            Else
                sb2.Append(akt)
            End If
        Loop

        If countChars <> tempLaenge Then
            Throw New GDTUserException("Invalid line length " & tempLaenge & ", " & countChars & " chars found.")
        Else
            Return New GDTRecord(sb1.ToString, sb2.ToString)
        End If
    End Function

    Public Sub writeToStream(ByRef writer As StreamWriter)
        ' 3 length digits plus 4 code characters, then 2 for the line break. CR LF is written
        ' explicitly, since WriteLine ends a line with LF only under Mono.
        Dim length As Integer = 7
        If contents IsNot Nothing Then
            length += contents.Length
        End If
        length += 2
        ' ToString("000") pads to three digits; a line of 1000 characters or more gets a
        ' four-digit length.
        writer.Write(length.ToString("000") & fieldCode & contents & vbCrLf)
    End Sub
End Class
