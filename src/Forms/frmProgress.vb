''' <summary>
''' Progress of a batch scan: the file being scanned, a bar and "File n of m". Cancel sets
''' cancelScan, which the scan reads between files.
''' </summary>
Public Class frmProgress

    Public cancelScan As Boolean = False

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        cancelScan = True
    End Sub

End Class
