Imports System.IO

''' <summary>
''' Reads [section] key=value pairs from an ini file. Section and key names are matched
''' case-insensitively; lines starting with ; or # are comments.
''' </summary>
Public Class IniFile

    Private values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Reads the whole file once. Keys before any section header belong to the section "".
    ''' </summary>
    Public Sub New(ByVal path As String)
        Dim section As String = ""
        For Each rawLine As String In File.ReadAllLines(path)
            Dim line As String = rawLine.Trim()
            If line = "" OrElse line.StartsWith(";") OrElse line.StartsWith("#") Then
                Continue For
            End If
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                section = line.Substring(1, line.Length - 2).Trim()
            Else
                Dim eq As Integer = line.IndexOf("="c)
                If eq > 0 Then
                    values(section & "|" & line.Substring(0, eq).Trim()) = line.Substring(eq + 1).Trim()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The value of key in section, or defaultValue when the section or the key is missing.
    ''' </summary>
    Public Function GetString(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        Dim value As String = Nothing
        If values.TryGetValue(section & "|" & key, value) Then
            Return value
        End If
        Return defaultValue
    End Function

End Class
