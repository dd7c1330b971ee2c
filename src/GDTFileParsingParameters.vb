''' <summary>
''' Hands out parsed GDT records in order, tracking the index of the next record and the encoding
''' the records were read with.
''' </summary>
Public Class GDTFileParsingParameters

    Private inputRecords As List(Of GDTRecord) = Nothing
    Private rowIndex As Integer = 0
    Private currentEncoding As Text.Encoding = Nothing

    Public Sub New(ByRef inputRecords As List(Of GDTRecord), enc As Text.Encoding)
        Me.inputRecords = inputRecords
        Me.rowIndex = 0
        Me.currentEncoding = enc

        ' Requiring at least three records lets callers read the two header records without
        ' checking for Nothing.
        If inputRecords.Count < 3 Then
            Throw New GDTUserException("GDT-Datei hat zu wenig Zeilen.")
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing once the index passes the last record, which ends GDTFileV1's record loop.
    ''' </summary>
    Public Function getNextRecord() As GDTRecord
        If Me.rowIndex < Me.inputRecords.Count Then
            Dim nextRecord As GDTRecord = Me.inputRecords(Me.rowIndex)
            Me.rowIndex += 1
            Return nextRecord
        End If
        Return Nothing
    End Function

    Public Function getCurrentRowIndex() As Integer
        Return Me.rowIndex
    End Function

    Public Function getCurrentEncoding() As Text.Encoding
        Return Me.currentEncoding
    End Function

End Class
