''' <summary>
''' Shows a scan result briefly without waiting for input. The caller sizes the form from
''' lblMessage, which sizes itself to its text.
''' </summary>
Public Class frmClosing

    ''' <summary>
    ''' Also handles the window messages waiting, so that the form is on screen and drawn before
    ''' the caller blocks its thread.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
