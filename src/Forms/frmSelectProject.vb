Imports System.Windows.Forms

''' <summary>
''' Asks for a project folder. OK sets selectedFolder from the folder box; Cancel leaves it empty.
''' </summary>
Public Class frmSelectProject

    ''' <summary>
    ''' The folder chosen with OK, "" otherwise.
    ''' </summary>
    Public selectedFolder As String = ""

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
        Using dlg As New FolderBrowserDialog
            dlg.SelectedPath = txtFolder.Text
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                txtFolder.Text = dlg.SelectedPath
            End If
        End Using
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        selectedFolder = txtFolder.Text.Trim()
    End Sub

End Class
