' A stand-in for the MicroStation host (not the real API), written from the add-in's calls:
' the message center and the ByLevel weight.

Namespace Bentley.DgnPlatformNET

    Public Enum OutputMessagePriority
        None
        Info
        Warning
        [Error]
    End Enum

    Public Enum NotifyTextAttributes
        WindowDialog
    End Enum

    Public Enum OutputMessageAlert
        Balloon
        Dialog
    End Enum

    Public Class NotifyMessageDetails
        Friend ReadOnly BriefMessage As String

        Public Sub New(ByVal priority As OutputMessagePriority, ByVal briefMessage As String, ByVal detailedMessage As String,
                       ByVal attributes As NotifyTextAttributes, ByVal alert As OutputMessageAlert)
            Me.BriefMessage = briefMessage
        End Sub
    End Class

    Public NotInheritable Class NotificationManager
        ''' <summary>Prints the brief message as one line to standard output.</summary>
        Public Shared Sub OutputMessage(ByVal message As NotifyMessageDetails)
            Host.WriteMessage(message.BriefMessage)
        End Sub
    End Class

    Public NotInheritable Class Weight
        ''' <summary>The line weight of an element that takes its weight from its level.</summary>
        Public Const ByLevel As Integer = -1
    End Class

End Namespace
