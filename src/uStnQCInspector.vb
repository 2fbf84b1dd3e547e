' Loads as a MicroStation add-in: the constructor checks that CADDStandards.xml and
' CADDStandardsLookup.xml exist and reads the close-dialog time from an ini file beside the DLL
' and from a workspace configuration variable. After Run registers filecloser for new-design-file
' events, each Before event runs KeyinCommands.QCQuick on the file still active, unless
' CloseDialogTime resolved to 0. Shared fields carry this state between the constructor, the event
' handler and other callers. It also has helpers that format bytes as hex and copy an embedded
' resource to disk.
Imports System.IO

Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms
Imports Bentley.DgnPlatformNET
Imports Bentley.DgnPlatformNET.DgnEC
Imports Bentley.DgnPlatformNET.Elements
Imports Bentley.DgnPlatformNET.ItemTypeLibrary
Imports Bentley.GeometryNET
Imports Bentley.MstnPlatformNET
Imports Bentley.MstnPlatformNET.InteropServices
Imports System.Environment

Imports BMI = Bentley.Interop.MicroStationDGN

<AddInAttribute(MdlTaskID:="uStnQCInspector")>
Public Class uStnQCInspector
    Inherits AddIn

    ''' <summary>
    ''' Set to this instance by the constructor and returned by GetApp; it is Nothing until the
    ''' platform constructs the add-in.
    ''' </summary>
    Public Shared s_App As uStnQCInspector
    Public Shared m_AddIn As AddIn
    ''' <summary>
    ''' Captured once in the constructor; filecloser reads the active design file name through it.
    ''' </summary>
    Public Shared m_App As BMI.Application
    Public Shared QCYear As String = "current"
    Public Shared dlgPt As Drawing.Point
    Public Shared restarted As Boolean = False

    ''' <summary>
    ''' Set True only when CloseDialogTime resolves to 0, which makes filecloser skip the QCQuick
    ''' call.
    ''' </summary>
    Public Shared suppressFileCloseCheck As Boolean = False

    Public Shared currentfilename As String = ""
    Public Shared datagridopen As Boolean = False
    ''' <summary>
    ''' Becomes True when both standards XML files are found. filecloser can set it True again but
    ''' never clears it, so a True set at load stays True.
    ''' </summary>
    Public Shared validRuleFile As Boolean = False
    Public Shared passFailPercentage As Integer = 90
    Public Shared hasQCProjectRun As Boolean = False
    Public Shared checkClosingFile As Boolean
    Public Shared EnvironmentVersion As String
    ''' <summary>
    ''' Starts at 2, is then overridden by the ini value and then by the QCInspectorCloseTime
    ''' configuration variable; 0 turns off the close check.
    ''' </summary>
    Public Shared CloseDialogTime As Integer
    Public Shared keyCommands As KeyinCommands


    Shared Function GetApp() As uStnQCInspector
        Return s_App
    End Function
    '================================================================================================================================
    Overloads Shared Function GetComApp() As BMI.Application
        Return Utilities.ComApp
    End Function


    Protected Overrides Sub OnUnloading(ByVal eventArgs As AddIn.UnloadingEventArgs)
        MyBase.OnUnloading(eventArgs)


    End Sub

    Public Shared fileCloseFlag As Boolean

    ''' <summary>
    ''' Runs for both halves of a design-file change: the Before half runs the QC check on the
    ''' outgoing file, and the After half looks again for the standards files.
    ''' </summary>
    Public Sub filecloser(ByVal sender As Object, ByVal e As Bentley.MstnPlatformNET.AddIn.NewDesignFileEventArgs)
        ' Because restarted is cleared on every event, a Before event with the check not
        ' suppressed always reaches the first QCQuick call.
        restarted = False
        If e.WhenCode = Bentley.MstnPlatformNET.AddIn.NewDesignFileEventArgs.When.Before Then
            If suppressFileCloseCheck = False Then
                If (restarted = False) Then
                    If (e.WhenCode = Bentley.MstnPlatformNET.AddIn.NewDesignFileEventArgs.When.Before) Then
                        KeyinCommands.QCQuick(m_App.ActiveDesignFile.FullName, False, True)
                    End If
                Else
                    If (e.WhenCode = Bentley.MstnPlatformNET.AddIn.NewDesignFileEventArgs.When.Before And fileCloseFlag) Then
                        KeyinCommands.QCQuick(m_App.ActiveDesignFile.FullName, False, True)
                        fileCloseFlag = False
                    ElseIf (e.WhenCode = Bentley.MstnPlatformNET.AddIn.NewDesignFileEventArgs.When.Before And fileCloseFlag = False) Then
                        fileCloseFlag = True

                    End If

                End If
            End If
        End If
        Try
            Cursor.Current = Cursors.WaitCursor
            ' The wait cursor set above is restored in Finally even if the lookup throws.
            If e.WhenCode = Bentley.MstnPlatformNET.AddIn.NewDesignFileEventArgs.When.After Then
                Dim Loc As String = Assembly.GetExecutingAssembly().Location   'able to get xml file
                Dim longFileName = Loc.ToLower.Replace("apps\ustnqcinspector\connectqcinspector.dll", String.Empty) & "standardsData\CADDStandards.xml"
                Dim longfileLookupName = Loc.ToLower.Replace("apps\ustnqcinspector\connectqcinspector.dll", String.Empty) & "standardsData\CADDStandardsLookup.xml"
                Try
                    Dim dfile As New FileInfo(longFileName)
                    Dim dfileLookup = New FileInfo(longfileLookupName)
                    ' Both files must exist; a missing lookup file leaves the flag unchanged.
                    If dfile.Exists AndAlso dfileLookup.Exists Then
                        validRuleFile = True
                    End If
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show("Standards xml data files cannot be found")
                End Try
            End If
        Catch ex As Exception
            MsgBox("Error in file open/close event: " & ex.Message)
        Finally
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Undoes AddHandlerCmd. Each AddHandler call adds another subscription, so calls to the two
    ''' should be paired.
    ''' </summary>
    Public Sub DropHandler()
        '  remove the file open/close handler
        RemoveHandler NewDesignFileEvent, AddressOf Me.filecloser
    End Sub
    Public Sub AddHandlerCmd()
        '  register the file open/close handler
        AddHandler NewDesignFileEvent, AddressOf Me.filecloser
    End Sub

    '================================================================================================================================
    Public Sub New(ByVal mdlDesc As IntPtr)
        MyBase.New(mdlDesc)
        s_App = Me

        m_App = Utilities.ComApp
        fileCloseFlag = True
        Dim fldrLoc As String = Assembly.GetExecutingAssembly().Location   'able to get xml file
        ' fldrLoc only builds the MasterStandards.xlsx name, and that name is used only in a
        ' failure message.
        fldrLoc = fldrLoc.Replace("CONNECTQCInspector.dll", "").Replace("%", " ")

        Dim fileLoc As String = fldrLoc & "MasterStandards.xlsx"
        Dim fl As FileInfo = New FileInfo(fileLoc)

        Dim loc As String = Assembly.GetExecutingAssembly().Location   'able to get xml file
        Dim longFileName = loc.ToLower.Replace("apps\ustnqcinspector\connectqcinspector.dll", String.Empty) & "standardsData\CADDStandards.xml"
        Dim longfileLookupName = loc.ToLower.Replace("apps\ustnqcinspector\connectqcinspector.dll", String.Empty) & "standardsData\CADDStandardsLookup.xml"
        Dim dfile As New FileInfo(longFileName)
        Dim dfileLookup = New FileInfo(longfileLookupName)

        Try
            If dfile.Exists AndAlso dfileLookup.Exists Then  'able to find xml file
                validRuleFile = True
            Else

                ' Fallback when the install-relative files are missing. If the variable is unset
                ' it returns Nothing, EndsWith throws, and the catch below shows the not-found
                ' message.
                Dim sFolder As String = System.Environment.GetEnvironmentVariable("PELTELIN_CE_STANDARDS")

                ' Adds a backslash only when the folder lacks a trailing separator, so "D:\std"
                ' and "D:\std\" both give D:\std\CADDStandards.xml.
                If (sFolder.EndsWith("\") Or sFolder.EndsWith("/")) Then
                    longFileName = sFolder & "CADDStandards.xml"
                    longfileLookupName = sFolder & "CADDStandardsLookup.xml"
                Else
                    longFileName = sFolder & "\CADDStandards.xml"
                    longfileLookupName = sFolder & "\CADDStandardsLookup.xml"
                End If

                If (File.Exists(longFileName) AndAlso File.Exists(longfileLookupName)) Then
                    validRuleFile = True
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Standards xml data files cannot be found")
        End Try

        ' Everything after this point, including reading the timing settings, runs only when the
        ' rule files were found.
        If validRuleFile Then
            'initialize startup message to the console
            Dim message As New NotifyMessageDetails(OutputMessagePriority.None, "Loading QC Rules", "QC Inspector Loading Rules", CType(8, NotifyTextAttributes), OutputMessageAlert.Balloon)
            NotificationManager.OutputMessage(message)


            Try

                If validRuleFile = True Then
                    ' Default used when neither the ini file nor the configuration variable gives
                    ' a numeric value.
                    CloseDialogTime = 2
                    Dim iniLoc As String = Assembly.GetExecutingAssembly().Location
                    Dim iniF = iniLoc.Replace(".dll", ".ini")
                    Dim iniFile As New FileInfo(iniF)

                    If iniFile.Exists Then
                        Dim iniIO As New IniFile(iniF)
                        ' Reads the ini file that sits next to the DLL, with the same name and an
                        ' .ini extension; without that file the version falls back to FDOTORD.
                        EnvironmentVersion = iniIO.GetString("EnvironmentSettings", "EnvironmentVersion", "FDOTORD")
                        ' A non-numeric value leaves the default of 2 in place.
                        Dim iniTime As String = iniIO.GetString("EnvironmentSettings", "CloseDialogTime", "2")
                        ' IsNumeric accepts decimals and CInt rounds them, so "2.5" becomes 2 and
                        ' "3.5" becomes 4.
                        If IsNumeric(iniTime) Then CloseDialogTime = CInt(iniTime)
                    Else
                        EnvironmentVersion = "FDOTORD"
                    End If

                    Try
                        Dim temp As String
                        m_App.ActiveWorkspace.ConfigurationVariableValue("QCInspectorCloseTime", False)
                        ' The workspace variable is applied after the ini file, so it wins: an ini
                        ' value of 5 with QCInspectorCloseTime=0 ends as 0. Any error reading it
                        ' is ignored.
                        temp = m_App.ActiveWorkspace.ConfigurationVariableValue("QCInspectorCloseTime", False)
                        If IsNumeric(temp) Then
                            CloseDialogTime = CInt(temp)
                        End If
                    Catch ex As Exception

                    End Try
                    ' 0 from either source turns off the QC run that filecloser does before a file
                    ' change.
                    If CloseDialogTime = 0 Then
                        suppressFileCloseCheck = True
                    End If
                    Try
                        Cursor.Current = Cursors.WaitCursor
                        Cursor.Current = Cursors.Default
                    Catch ex As Exception
                        Cursor.Current = Cursors.Default
                    End Try
                Else
                    MsgBox("Rule file:   " & fl.FullName + " Not found" & vbCrLf + "QC checking disabled")
                    Dim message2 As New NotifyMessageDetails(OutputMessagePriority.Warning, "QC Rules Failed", "Rule file " & fl.FullName + " Not found" & vbCrLf + "QC checking disabled", CType(8, NotifyTextAttributes), OutputMessageAlert.Balloon)
                    NotificationManager.OutputMessage(message2)
                End If

            Catch ex As Exception
            End Try
        Else
            ' The message shows only the install-relative path, even when the environment-variable
            ' folder was also tried.
            MsgBox("Unable to read standards from: " & loc.ToLower.Replace("apps\ustnqcinspector\connectqcinspector.dll", String.Empty) & "standardsData\CADDStandards.xml")
        End If

    End Sub
    '================================================================================================================================
    Public Function ToHexString(ByVal bytes() As Byte) As String
        ' Builds two-digit uppercase hex for each byte and puts a dash before every fourth byte;
        ' {1, &HAB, 2, 3, 4} gives "01AB0203-04". An empty array gives "", and any exception also
        ' returns what was built so far.
        Dim tempString As String = ""
        Try
            Dim strHex As String
            Dim iCounter As Integer

            For iCounter = 0 To bytes.Length - 1
                ' The iCounter >= 4 test keeps a dash from appearing before the first byte.
                If iCounter >= 4 And iCounter Mod 4 = 0 Then
                    tempString &= "-"
                End If
                strHex = Hex(bytes(iCounter))
                ' Hex gives no leading zero, so single digits are padded to keep each byte two
                ' characters wide.
                If Len(strHex) = 1 Then
                    tempString &= "0" & strHex
                Else
                    tempString &= strHex
                End If
            Next
        Catch ex As Exception
        End Try
        Return tempString
    End Function
    '================================================================================================================================
    Public Shared Sub SaveToDisk(ByVal resourceName As String, ByVal fileName As String)
        ' Copies the first manifest resource whose name contains resourceName, ignoring case, to
        ' fileName; if no name matches, nothing is written.
        Dim asm As Assembly = Assembly.GetExecutingAssembly()

        For Each res As String In asm.GetManifestResourceNames()
            ' A substring match, so "logo.png" matches a full resource name such as
            ' uStnQCInspector.Resources.logo.png; the first match in GetManifestResourceNames
            ' order wins.
            If (res.ToLower.IndexOf(resourceName.ToLower) <> -1) Then
                Using s As Stream = asm.GetManifestResourceStream(res)
                    If s IsNot Nothing Then
                        Using r As New BinaryReader(s)
                            Dim buffer As Byte() = r.ReadBytes(CInt(s.Length))
                            ' FileMode.Create overwrites an existing file at fileName.
                            Using fs As New FileStream(fileName, FileMode.Create)
                                Using w As New BinaryWriter(fs)
                                    w.Write(buffer)
                                End Using
                            End Using
                        End Using
                    End If
                End Using
                ' Stops after the first matching name even if its stream was Nothing, so later
                ' matches are never tried.
                Exit For
            End If
        Next
    End Sub
    '================================================================================================================================
    Protected Overrides Function Run(ByVal commandLine() As String) As Integer
        ' Registers the file-change handler each time Run is called; the function assigns no
        ' return value, so it returns 0.
        AddHandlerCmd()
    End Function
    '================================================================================================================================

End Class
