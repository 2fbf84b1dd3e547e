''' <summary>
''' Shows a scan result briefly without waiting for input. The caller sizes the form from
''' lblMessage, which sizes itself to its text.
''' </summary>
Public Class frmClosing

End Class
