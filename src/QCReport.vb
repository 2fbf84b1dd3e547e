Imports System.IO

Namespace Global.QCReportData

    ''' <summary>
    ''' The plain text QC report that BuildReport writes on every run.
    ''' </summary>
    Public Class QCReport

        ''' <summary>
        ''' One named exception of a design file and how many elements it excused.
        ''' </summary>
        Public Class _ExceptionEntry
            Public description As String
            Public numEntries As Integer
            Public numEntriesString As String
        End Class

        ''' <summary>
        ''' One design file's block of the report. Each field holds its whole line, label included,
        ''' e.g. "Rule: roadway".
        ''' </summary>
        Public Class QCReportItem
            Public _DesignFilename As String
            Public _QCStatus As String
            Public _ComplianceString As String
            Public _Rule As String
            Public _LastModifiedUser As String
            Public _LastModifiedDate As String
            Public _HashCodeString As String
            ''' <summary>
            ''' Exception name to its entry, in the order added.
            ''' </summary>
            Public _ExceptionList As New Dictionary(Of String, _ExceptionEntry)
        End Class

        ''' <summary>
        ''' The report: three header lines, a blank line, then one block per design file.
        ''' </summary>
        Public Class QCReportFile
            Public _QCReportFilename As String
            Public _StatusHeader As String
            Public _ReportDate As String
            Public _ReportUser As String
            Public _QCItems As List(Of QCReportItem)

            ''' <summary>
            ''' Writes (overwrites) the report at filename. Each item gives its fields one a line,
            ''' then a line per exception, e.g. "Exception: TempDetour (1) Temporary detour", then
            ''' its hash line and a blank line.
            ''' </summary>
            Public Sub WriteQCReportFile(ByVal filename As String)
                Using w As New StreamWriter(filename)
                    w.WriteLine(_StatusHeader)
                    w.WriteLine(_ReportDate)
                    w.WriteLine(_ReportUser)
                    w.WriteLine()
                    For Each item As QCReportItem In _QCItems
                        w.WriteLine(item._DesignFilename)
                        w.WriteLine(item._QCStatus)
                        w.WriteLine(item._ComplianceString)
                        w.WriteLine(item._Rule)
                        w.WriteLine(item._LastModifiedUser)
                        w.WriteLine(item._LastModifiedDate)
                        For Each ex As KeyValuePair(Of String, _ExceptionEntry) In item._ExceptionList
                            w.WriteLine("Exception: " & ex.Key & " (" & ex.Value.numEntriesString & ") " & ex.Value.description)
                        Next
                        w.WriteLine(item._HashCodeString)
                        w.WriteLine()
                    Next
                End Using
            End Sub

            ''' <summary>
            ''' The formatted SHA-1 of the written report at _QCReportFilename (KeyinCommands.CalcHash).
            ''' </summary>
            Public Function GenerateReportHashcode() As String
                Return Global.uStnQCInspector.KeyinCommands.CalcHash(_QCReportFilename)
            End Function
        End Class

    End Class

End Namespace
