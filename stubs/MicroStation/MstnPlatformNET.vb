' A stand-in for the MicroStation host (not the real API), written from the add-in's calls:
' the add-in base class, its attribute and the host's application object.

Namespace Bentley.MstnPlatformNET

    ''' <summary>
    ''' The base class of an add-in. The host creates the add-in, calls Run and raises
    ''' NewDesignFileEvent around every design file it opens.
    ''' </summary>
    Public MustInherit Class AddIn

        ''' <summary>Every add-in created so far, in creation order.</summary>
        Friend Shared ReadOnly Loaded As New List(Of AddIn)

        Public Event NewDesignFileEvent(ByVal sender As Object, ByVal e As AddIn.NewDesignFileEventArgs)

        Public Sub New(ByVal mdlDesc As IntPtr)
            Loaded.Add(Me)
        End Sub

        Protected MustOverride Function Run(ByVal commandLine() As String) As Integer

        Protected Overridable Sub OnUnloading(ByVal e As AddIn.UnloadingEventArgs)
        End Sub

        ''' <summary>Lets the host call Run.</summary>
        Friend Function CallRun(ByVal commandLine() As String) As Integer
            Return Run(commandLine)
        End Function

        ''' <summary>Lets the host raise NewDesignFileEvent.</summary>
        Friend Sub RaiseNewDesignFile(ByVal whenCode As NewDesignFileEventArgs.When)
            RaiseEvent NewDesignFileEvent(Me, New NewDesignFileEventArgs(whenCode))
        End Sub

        Public Class UnloadingEventArgs
            Inherits EventArgs
        End Class

        Public Class NewDesignFileEventArgs
            Inherits EventArgs

            Public Enum [When]
                Before
                After
            End Enum

            Private ReadOnly m_whenCode As [When]

            Friend Sub New(ByVal whenCode As [When])
                m_whenCode = whenCode
            End Sub

            Public ReadOnly Property WhenCode As [When]
                Get
                    Return m_whenCode
                End Get
            End Property
        End Class

    End Class

    ''' <summary>Marks the add-in class the host creates.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class AddInAttribute
        Inherits Attribute

        Public Property MdlTaskID As String
    End Class

End Namespace

Namespace Bentley.MstnPlatformNET.InteropServices

    Public NotInheritable Class Utilities

        Private Shared s_comApp As Bentley.Interop.MicroStationDGN.Application

        ''' <summary>The host's one application object, created on first use.</summary>
        Public Shared Property ComApp As Bentley.Interop.MicroStationDGN.Application
            Get
                If s_comApp Is Nothing Then
                    s_comApp = New Bentley.Interop.MicroStationDGN.Application()
                End If
                Return s_comApp
            End Get
            Set(ByVal value As Bentley.Interop.MicroStationDGN.Application)
                s_comApp = value
            End Set
        End Property
    End Class

End Namespace
