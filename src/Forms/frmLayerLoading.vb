''' <summary>
''' Shows which model is being scanned. Cancel sets mycancel, which the scan reads between
''' elements.
''' </summary>
Public Class frmLayerLoading

    Public mycancel As Boolean = False

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        mycancel = True
    End Sub

End Class
