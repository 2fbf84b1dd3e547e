''' <summary>
''' Shows the elements found on legacy (inactive) levels in DataGridView1, one row per element,
''' under status labels. Shown modeless.
''' </summary>
Public Class frmTranslationGridView

    Public errorEntities As Integer
    Public totalEntities As Integer
    Public activefilename As String = ""
    Public rulefilename As String = ""
    Public qcyear As String = ""

End Class
