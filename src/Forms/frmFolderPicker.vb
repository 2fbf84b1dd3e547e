Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Picks the design files of a folder for a batch run, the report name and whether the report is
''' detailed. OK and Cancel set DialogResult; closing only hides the form, so it can be shown again.
''' </summary>
Public Class frmFolderPicker

    ''' <summary>
    ''' Fills lbFilesToProcess with the full paths of the folder's .dgn files. A missing folder
    ''' leaves the list empty.
    ''' </summary>
    Public Sub listFiles(ByVal folder As String)
        lbFilesToProcess.Items.Clear()
        If Directory.Exists(folder) Then
            Dim files As String() = Directory.GetFiles(folder, "*.dgn")
            Array.Sort(files, StringComparer.OrdinalIgnoreCase)
            lbFilesToProcess.Items.AddRange(files)
        End If
    End Sub

    Private Sub btnList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnList.Click
        listFiles(txtFolder.Text)
    End Sub

    ''' <summary>
    ''' Drops the selected rows, highest index first so the other indices stay valid.
    ''' </summary>
    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemove.Click
        Dim rows As New List(Of Integer)(lbFilesToProcess.SelectedIndices.Cast(Of Integer)())
        rows.Sort()
        rows.Reverse()
        For Each row As Integer In rows
            lbFilesToProcess.Items.RemoveAt(row)
        Next
    End Sub

End Class
