' Runs the key-in commands of a MicroStation add-in that checks design files against level
' standards and reports a compliance percentage for each file. QCQuick, QCCheck, QCBatch and the
' two project commands all pass through ScanFile. ScanFile opens or reuses a design file and walks
' each non-attachment model through scanModel and CheckElements, where Check2DModel, Check3DModel
' and QCElement decide whether an element's level or by-level symbology is wrong. QCLegacy takes
' the parallel ScanTranslationFile path, which flags elements on inactive levels. Each scan
' returns a clsFileError summary and, when it finds errors, adds the file's clsEntityErrorList to
' a dictionary keyed by path. Single-file commands show the results in a grid or a timed message,
' while ProcessFiles scans many paths for BuildReport and the shared scanningCanceled flag stops
' both once set.
Imports System.Data.OleDb
Imports Bentley.Interop
Imports Bentley.MicroStation.InteropServices
Imports Bentley.MicroStation
Imports Bentley.Interop.MicroStationDGN
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports PELTELIN.CADD.Standards
Imports uStnQCInspector.FileCustomDataItems
Imports Bentley.DgnPlatformNET
Imports QCReportData
Imports System.IO


Public Class KeyinCommands

    ''' <summary>
    ''' Caps the named exceptions read from a rule's exception file and the number of entries
    ''' exceptionOverides tries for each element. It also sizes the row buffer in BuildDataGridView:
    ''' maxExceptions - 1 as the upper bound gives ten slots, of which nine carry columns.
    ''' </summary>
    Public Const maxExceptions As Integer = 10
    ''' <summary>
    ''' Row limit for both error grids. They stop adding rows once their running count, kept across
    ''' all files, passes this value, and they warn when one file's error list is larger than it.
    ''' </summary>
    Public Const maxErrorToProcess As Integer = 10000
    ''' <summary>
    ''' Win32 FindWindow, used to detect a results window that is already open by its exact title.
    ''' Passing Nothing as the class name matches a window of any class, and IntPtr.Zero comes back
    ''' when no window has that title.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="FindWindow", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function FindWindow(lpClassName As String, lpWindowName As String) As IntPtr
    End Function
    ''' <summary>
    ''' Shared cancel flag for a whole run. QCQuick, QCLegacy and ProcessFiles reset it at their
    ''' start. The batch progress form and the per-model scanning widget set it. Once it is true,
    ''' the remaining models and files are skipped, and no result message, grid or report is
    ''' produced for that run.
    ''' </summary>
    Public Shared scanningCanceled As Boolean = False
    ''' <summary>
    ''' Global version verification key-in command for testing purposes
    ''' </summary>
    ''' <param name="unparsed"></param>
    ''' <remarks>uStnQCInspector.KeyinCommands.FileVersion</remarks>
    Public Shared Sub FileVersion(ByVal unparsed As String)
        ' The label is chosen by testing the start of the version text. Major 7 gives (V7). Major
        ' 8 with a minor starting with 1 gives (Select Series), and with a minor starting with 2
        ' gives (CONNECT). Any other pair shows the bare numbers. Because these are prefix tests,
        ' a minor of 12 would also read as Select Series.
        Dim oDgnFile As MicroStationDGN.DesignFile
        oDgnFile = m_App.ActiveDesignFile
        Dim dgnVersion As String = String.Empty
        If oDgnFile.FormatMajorVersion.ToString().StartsWith("7") Then
            dgnVersion = " (V7)"
        End If
        If oDgnFile.FormatMajorVersion.ToString().StartsWith("8") Then
            If oDgnFile.FormatMinorVersion.ToString().StartsWith("1") Then
                dgnVersion = " (Select Series)"
            End If
            If oDgnFile.FormatMinorVersion.ToString().StartsWith("2") Then
                dgnVersion = " (CONNECT)"
            End If
        End If
        MessageBox.Show("Dgn version: " + oDgnFile.FormatMajorVersion.ToString() + ":" + oDgnFile.FormatMinorVersion.ToString() + dgnVersion)
    End Sub

    Public Shared Sub QCStart(ByVal unparsed As String)

        ' Clears suppressFileCloseCheck, the same shared flag that QCBatch raises for the length
        ' of a batch, and sets the shared restarted flag.
        suppressFileCloseCheck = False
        restarted = True
    End Sub

    Public Shared Sub QCStop(ByVal unparsed As String)

        ' Raises suppressFileCloseCheck until QCStart clears it. QCBatch also clears it when its
        ' dialog loop ends, so running a batch ends a stop set here.
        suppressFileCloseCheck = True
    End Sub
    Public Shared Sub QCCheck(ByVal unparsed As String)

        ' Scans the active file with interactive False and showStatus True. No per-element details
        ' are kept, so the results come back as counts and appear in the timed closing form rather
        ' than the grid. In this mode the folder check can also fail the file without scanning it.
        If validRuleFile = True Then
            QCQuick(m_App.ActiveDesignFile.FullName, False, True)
        Else
            MsgBox("Invalid Rule file detected, processing has stopped")
        End If
    End Sub
    ''' <summary>
    ''' Version information for application.
    ''' </summary>
    ''' <param name="unparsed"></param>
    ''' <remarks>uStnQCInspector.KeyinCommands.QCVersion</remarks>
    Public Shared Sub QCVersion(ByVal unparsed As String)
        ' The version shown is the assembly version of this add-in. The lines are joined with vbLf
        ' inside one information box.
        MsgBox("QCInspector Suite version: " + My.Application.Info.Version.ToString() + _
               vbLf + "Copyright PELTELIN 2020" + _
               vbLf + vbLf + "For Support Contact: PELTELIN - Help Desk" & _
               vbLf + "Phone: 1-555-010-0100 ext. 1000" & _
               vbLf + "Email: qc.support@support.example", MsgBoxStyle.Information, _
               "QCInspector")
    End Sub

    ''' <summary>
    ''' Scan & report all DGN files in the active sub-project folder
    ''' </summary>
    ''' <param name="unparsed"></param>
    ''' <remarks>uStnQCInspector.KeyinCommands.QCProject</remarks>
    Public Shared Sub QCProject(ByVal unparsed As String)
        ' The flag is cleared on entry, so the folder picker is shown on every call. It is set
        ' again as soon as a folder has been chosen.
        hasQCProjectRun = False
        If Not hasQCProjectRun Then

            Dim proj As String = String.Empty

            Dim filelist As New List(Of String)
            Dim allFiles As New List(Of String)
            Dim frmProject As New frmSelectProject
            ' frmSelectProject returns the chosen folder through selectedFolder. An empty value
            ' means nothing was chosen, and the command then ends without a message.
            frmProject.ShowDialog()

            If Not String.IsNullOrEmpty(frmProject.selectedFolder) Then
                hasQCProjectRun = True
                proj = frmProject.selectedFolder
                If Directory.Exists(proj) Then
                    ' A folder counts as a project only when it has a _meta_info subfolder, which
                    ' is also where the report is written.
                    If Directory.Exists(proj & "\_meta_info") Then
                        ' Collects every .dgn file below the project folder, at any depth of
                        ' subfolders.
                        For Each locfile In Directory.GetFiles(proj, "*.dgn", SearchOption.AllDirectories)

                            allFiles.Add(locfile)
                        Next

                        ' filelist and allFiles name the same list object, so sorting allFiles
                        ' also sets the order in which ProcessFiles visits the files.
                        filelist = allFiles
                        allFiles.Sort()

                        If filelist.Count > 0 Then
                            ' results maps each scanned path to its summary. errors maps paths to
                            ' their per-element error lists, and ScanFile adds a path only when
                            ' that file has errors.
                            Dim results As New Dictionary(Of String, clsFileError)
                            Dim errors As New Dictionary(Of String, clsEntityErrorList)
                            Cursor.Current = Cursors.WaitCursor
                            If filelist IsNot Nothing AndAlso filelist.Count > 0 Then
                                ' detailedReport False keeps the per-element lists empty and lets
                                ' the folder check skip files entirely. openGraphical False opens
                                ' each file for program access.
                                ProcessFiles(filelist, results, errors, False, False)
                                If Not scanningCanceled Then
                                    ' The report name is fixed, so each run writes
                                    ' ProjectQCReport.txt in _meta_info without going through the
                                    ' checkForOverwrite prompt that QCBatch uses.
                                    BuildReport(proj & "\_meta_info\ProjectQCReport.txt", results, errors, False)
                                End If
                            Else
                                MessageBox.Show("")
                            End If
                            Cursor.Current = Cursors.Default
                        Else
                            ' Reached when the project holds no .dgn file at any depth.
                            MessageBox.Show("No dgn files found in selected project")
                        End If
                    Else
                        MessageBox.Show("The selected folder is not a valid project folder: no _meta_info folder detected")

                    End If
                End If
            End If
        Else
            Dim res As DialogResult
            Dim mesg As String = "Due to MicroStation memory issues, QCProject may only be run once per MicroStation session" + vbCrLf + vbCrLf + _
                "Would you like to restart your session?"
            res = MessageBox.Show(mesg, "Attention", MessageBoxButtons.YesNo)
            If res = DialogResult.Yes Then
                Try
                    m_App.Quit()
                Catch ex As System.Exception
                    MessageBox.Show("Exception trying to close application" + vbCrLf + ex.Message)
                End Try
            End If
        End If

    End Sub
    ''' <summary>
    ''' Scan & report all DGN files in the active sub-project folder
    ''' </summary>
    ''' <param name="unparsed"></param>
    ''' <remarks>uStnQCInspector.KeyinCommands.QCProjectGraphical</remarks>
    Public Shared Sub QCProjectGraphical(ByVal unparsed As String)
        hasQCProjectRun = False
        If Not hasQCProjectRun Then

            Dim proj As String = String.Empty

            Dim filelist As New List(Of String)
            Dim allFiles As New List(Of String)
            Dim frmProject As New frmSelectProject
            frmProject.ShowDialog()

            If Not String.IsNullOrEmpty(frmProject.selectedFolder) Then
                hasQCProjectRun = True
                proj = frmProject.selectedFolder
                If Directory.Exists(proj) Then
                    If Directory.Exists(proj & "\_meta_info") Then
                        For Each locfile In Directory.GetFiles(proj, "*.dgn", SearchOption.AllDirectories)

                            allFiles.Add(locfile)
                        Next

                        filelist = allFiles
                        allFiles.Sort()

                        If filelist.Count > 0 Then
                            Dim results As New Dictionary(Of String, clsFileError)
                            Dim errors As New Dictionary(Of String, clsEntityErrorList)
                            Cursor.Current = Cursors.WaitCursor
                            If filelist IsNot Nothing AndAlso filelist.Count > 0 Then
                                ' Passing openGraphical True is the only difference from
                                ' QCProject. Each file is opened with OpenDesignFile instead of
                                ' OpenDesignFileForProgram, and ScanFile closes it after scanning
                                ' only when it is not the same object as the active design file.
                                ProcessFiles(filelist, results, errors, False, True)
                                If Not scanningCanceled Then
                                    BuildReport(proj & "\_meta_info\ProjectQCReport.txt", results, errors, False)
                                End If
                            Else
                                MessageBox.Show("")
                            End If
                            Cursor.Current = Cursors.Default
                        Else
                            MessageBox.Show("No dgn files found in selected project")
                        End If
                    Else
                        MessageBox.Show("The selected folder is not a valid project folder: no _meta_info folder detected")

                    End If
                End If
            End If
        Else
            Dim res As DialogResult
            Dim mesg As String = "Due to MicroStation memory issues, QCProject may only be run once per MicroStation session" + vbCrLf + vbCrLf + _
                "Would you like to restart your session?"
            res = MessageBox.Show(mesg, "Attention", MessageBoxButtons.YesNo)
            If res = DialogResult.Yes Then
                Try
                    m_App.Quit()
                Catch ex As System.Exception
                    MessageBox.Show("Exception trying to close application" + vbCrLf + ex.Message)
                End Try
            End If
        End If

    End Sub
    ''' <summary>
    ''' Scan & report multiple DGN files.
    ''' </summary>
    ''' <param name="unparsed"></param>
    ''' <remarks>uStnQCInspector.KeyinCommands.QCBatch</remarks>
    Public Shared Sub QCBatch(ByVal unparsed As String)

        ' Runs only while the shared validRuleFile flag is true, like QCCheck, QCQuick and
        ' QCLegacy.
        If validRuleFile = True Then

            ' One form instance serves every pass of the loop below. It is disposed only when the
            ' user closes it without choosing OK.
            Dim frmBatch As New frmFolderPicker
            Dim dialogClosed As Boolean = False
            ' The active file and model names are captured before any scan, so that a finished run
            ' can reopen them.
            Dim originalFilename As String = m_App.ActiveDesignFile.FullName
            Dim originalModel As String = m_App.ActiveModelReference.Name
            Dim detailedReport As Boolean = False

            ' File-close checks are suppressed during the batch. They are turned back on once the
            ' dialog loop ends, whether the run completed or was cancelled.
            suppressFileCloseCheck = True

            Dim processLoop As Boolean = False
            ' The dialog is shown again until the user either starts a run with a usable report
            ' name and at least one file, or closes it. processLoop becomes True in those two
            ' cases and is set back to False when the report name is rejected or the file list is
            ' empty.
            While processLoop = False
                frmBatch.Text = "QC Batch (v2019.1.1.0)"


                ' Each pass resets the folder box to the active file's folder and refills the file
                ' list from that folder, so every reopening starts from the same place.
                Dim defaultFoldername As String = m_App.ActiveDesignFile.Path

                frmBatch.txtFolder.Text = defaultFoldername

                frmBatch.listFiles(defaultFoldername)
                frmBatch.Refresh()

                frmBatch.ShowDialog()

                ' Any result other than OK is treated as closing the dialog. That path skips the
                ' restore of the original file below.
                If frmBatch.DialogResult = Windows.Forms.DialogResult.OK Then
                    If frmBatch.cbDetailedReport.Checked = True Then
                        detailedReport = True
                    Else
                        detailedReport = False
                    End If

                    ' Returns a full report path, or an empty string when the name is rejected or
                    ' the user cancels the overwrite prompt. An empty string keeps the loop going.
                    Dim goodFilename As String = goodReportFilename(frmBatch.txtReportName.Text, frmBatch.txtFolder.Text)

                    If Not goodFilename = "" Then
                        processLoop = True

                        Dim filelist As New List(Of String)
                        ' Items are read as strings in list order, and that order becomes the
                        ' processing order.
                        If Not frmBatch.lbFilesToProcess.Items.Count <= 0 Then

                            For Each itm As String In frmBatch.lbFilesToProcess.Items
                                filelist.Add(itm)
                            Next

                            Dim results As New Dictionary(Of String, clsFileError)
                            Dim errors As New Dictionary(Of String, clsEntityErrorList)
                            If filelist IsNot Nothing Then
                                ' The checkbox value decides two things: whether ScanFile keeps
                                ' per-element errors, and whether BuildReport writes the HTML
                                ' report alongside the text report.
                                ProcessFiles(filelist, results, errors, detailedReport, False)
                                If Not scanningCanceled Then
                                    BuildReport(goodFilename, results, errors, detailedReport)
                                End If
                            End If
                        Else
                            MsgBox("No files are selected to process", MsgBoxStyle.Information)
                            processLoop = False
                        End If
                    Else
                        processLoop = False
                    End If

                Else

                    ' Closing on a non-OK result ends the loop, and the form is disposed here so
                    ' it is never shown again.
                    frmBatch.Close()
                    frmBatch.Dispose()
                    processLoop = True
                    dialogClosed = True

                End If

            End While

            ' After a run, reopens the file and model that were active before the dialog. A closed
            ' dialog leaves the session as it is.
            If dialogClosed = False Then
                m_App.OpenDesignFile(originalFilename, False)

                m_App.ActiveDesignFile.Models.Item(originalModel).Activate()

            End If
            ' Cleared on both the run and the close path. This also ends any stop set earlier by
            ' QCStop.
            suppressFileCloseCheck = False


        Else
            MsgBox("Invalid Rule file detected, processing has stopped")
        End If


    End Sub
    ''' <summary>
    ''' Calls QCQuick with default parameters
    ''' </summary>
    ''' <param name="unparsed"></param>
    ''' <remarks></remarks>
    Public Shared Sub QCQuick(ByVal unparsed As String)
        ' Scans the active file interactively with the status widget shown, so any errors open in
        ' the grid.
        If validRuleFile = True Then
            QCQuick(m_App.ActiveDesignFile.FullName, True, True)
        Else
            MsgBox("Invalid Rule file detected, processing has stopped")
        End If
    End Sub

    ''' <summary>
    ''' Scan active file for errors & displays results in the Data Grid
    ''' </summary>
    ''' <param name="filename">Filename.  If equal to "" (empty string) then the active
    ''' design file name is used and the QC Detailed grid will be displayed</param>
    ''' <param name="interactive">If False application is being run by a server process and the grid will not be displayed on screen.  Results
    ''' of the processing are buit into a data table and the Qurey datagrid for Quick reports is updated</param>
    ''' <param name="showStatus">Flag to include whether or not to show the status bar on the screen</param>
    ''' <remarks>uStnQCInspector.KeyinCommands.QCQuick("c:\workspace\my.dgn",false,true)</remarks>
    Public Shared Sub QCQuick(ByVal filename As String, ByVal interactive As Boolean, ByVal showStatus As Boolean)
        If validRuleFile = True Then

            ' When a window titled exactly QC Quick followed by this assembly's version is already
            ' open, the call returns without scanning. Because the title includes the running
            ' version, a window from another version does not block it.
            Dim dbName As String = "QC Quick (v" + My.Application.Info.Version.ToString() + ")"
            Dim dbHandle As IntPtr = FindWindow(Nothing, dbName)
            If dbHandle <> IntPtr.Zero Then
                Exit Sub
            End If
            ' Cleared here so that a cancel from a previous run does not suppress this run's
            ' message or grid.
            scanningCanceled = False

            Dim mesg As String = ""
            Dim filelist As New List(Of String)
            ' This object is kept only when ScanFile throws. In that case the catch shows the
            ' exception, and the checks below read this freshly created object.
            Dim results As New clsFileError
            Dim errors As New Dictionary(Of String, clsEntityErrorList)
            Dim detail As Boolean

            If interactive Then
                Dim msg As New NotifyMessageDetails(OutputMessagePriority.Info, "QC Scanning File", "QC Scanning File", NotifyTextAttributes.WindowDialog, OutputMessageAlert.Dialog)
                NotificationManager.OutputMessage(msg)
            End If

            ' Interactive runs keep per-element details for the grid. ScanFile also uses this flag
            ' to force its folder flag true, so for interactive runs a folder failure surfaces
            ' only through isFileInCorrectFolderDetail.
            detail = False

            If interactive = True Then
                detail = True
            End If

            Try
                ' ScanFile reuses the active design file when interactive is True or when the name
                ' equals the active file's name. Any other path is opened.
                results = ScanFile(filename, errors, detail, interactive, showStatus, filelist, False)
            Catch ex As Exception
                MessageBox.Show("Exception encountered: " + ex.Message + vbCrLf + "KeyinCommands.QCQuick call to ScanFile")
            End Try


            If Not scanningCanceled Then
                If Not results Is Nothing Then
                    ' inValidFilename is set when no rule matches the file mask, and also when the
                    ' file could not be opened.
                    If results.inValidFilename = True Then
                        mesg = "Invalid filename: " + filename + " encountered." + vbLf + vbLf + "No matching rule file"
                        If interactive = True Then
                            MsgBox(mesg, MsgBoxStyle.Critical)
                        Else
                            ' CloseDialogTime is multiplied by 1000 because showClosingResults
                            ' hands the value to Thread.Sleep, which takes milliseconds.
                            showClosingResults(mesg, SystemIcons.Information, (CloseDialogTime * 1000))
                        End If

                    ElseIf results.inValidFilename = False AndAlso results.isFileInCorrectFolder = False Then
                        mesg = "File not located in proper discipline folder: " + vbLf + filename
                        If interactive = True Then
                            MsgBox(mesg, MsgBoxStyle.Critical)
                        Else
                            showClosingResults(mesg, SystemIcons.Error, (CloseDialogTime * 1000))
                        End If
                    Else

                        ' A fully compliant file never opens the grid. The detail folder result is
                        ' folded into the message instead, turning a 100% file outside its folder
                        ' into a failure.
                        If results.percent = 100 Then

                            If results.isFileInCorrectFolderDetail Then
                                mesg = "File: " + filename + vbLf + vbLf + _
                                    "Compliance: 100%" & vbCrLf & _
                                    "Number of Elements Scanned: " + results.numEntities.ToString()
                            Else
                                mesg = "File: " + filename + vbLf + vbLf + _
                                    "Compliance: 100%" & vbCrLf & _
                                    "Number of Elements Scanned: " + results.numEntities.ToString() & vbCrLf & _
                                    "QC Status: Failed (file is not located in correct discipline folder)"
                            End If

                            If interactive = True Then
                                MsgBox(mesg, MsgBoxStyle.Information)
                            Else
                                showClosingResults(mesg, SystemIcons.Information, (CloseDialogTime * 1000))
                            End If
                        Else
                            ' Below 100%, interactive runs show the grid. The final argument
                            ' carries the folder check, so the grid can show a folder failure in
                            ' place of the percentage verdict.
                            mesg = "File: " + filename + vbLf + vbLf + _
                                    "Compliance: " & results.percent & "%"

                            If interactive = True Then
                                If results.isFileInCorrectFolderDetail Then
                                    BuildDataGridView(filename, errors, results.percent, results.numErrors, results.numEntities, results.ruleFilename, results.isCriticalFile, True)
                                Else
                                    BuildDataGridView(filename, errors, results.percent, results.numErrors, results.numEntities, results.ruleFilename, results.isCriticalFile, False)
                                End If
                            Else
                                showClosingResults(mesg, SystemIcons.Information, (CloseDialogTime * 1000))
                            End If
                        End If
                    End If
                End If
            End If
        Else
            MsgBox("Invalid Rule file detected, processing has stopped")
        End If
    End Sub
    ''' <summary>
    ''' Calls scanLegacy with default parameters
    ''' </summary>
    ''' <param name="unparsed"></param>
    ''' <remarks></remarks>
    Public Shared Sub QCLegacy(ByVal unparsed As String)
        If validRuleFile = True Then
            QCLegacy(m_App.ActiveDesignFile.FullName, True, True)
        Else
            MsgBox("Invalid Rule file detected, processing has stopped")
        End If
    End Sub

    ''' <summary>
    ''' Scan active file for errors & displays results in the Data Grid.  Scans files for legacy levels.
    ''' </summary>
    ''' <param name="filename">Filename.  If equal to "" (empty string) then the active
    ''' design file name is used and the QC Detailed grid will be displayed</param>
    ''' <param name="interactive">Fla to indicate if the scan is interactive or at the sever and if the grid should be displayed</param>
    ''' <param name="showStatus">Flag to determine whether to display the status bar/localized processing</param>
    ''' <remarks>uStnQCInspector.KeyinCommands.QCLegacy("c:\workspace\my.dgn")</remarks>
    Public Shared Sub QCLegacy(ByVal filename As String, ByVal interactive As Boolean, ByVal showStatus As Boolean)
        If validRuleFile = True Then

            ' The legacy grid built by BuildTranslationDataGridView carries this same title. While
            ' such a grid is open, a new legacy scan therefore returns at once.
            Dim dbName As String = "QC Legacy (v" + My.Application.Info.Version.ToString() + ")"
            Dim dbHandle As IntPtr = FindWindow(Nothing, dbName)
            If dbHandle <> IntPtr.Zero Then
                Exit Sub
            End If
            scanningCanceled = False
            Dim mesg As String = ""
            Dim filelist As New List(Of String)
            Dim results As clsFileError
            Dim errors As New Dictionary(Of String, clsEntityErrorList)
            Dim detail As Boolean

            If interactive Then
                Dim msg As New NotifyMessageDetails(OutputMessagePriority.Info, "QC Scanning File", "QC Scanning File", NotifyTextAttributes.WindowDialog, OutputMessageAlert.Dialog)
                NotificationManager.OutputMessage(msg)
            End If

            ' Interactive runs keep per-element details for the grid. Other runs keep only counts.
            detail = False

            If interactive = True Then
                detail = True
            End If

            ' Unlike the ScanFile call in QCQuick, no Try surrounds this call, so an exception
            ' from ScanTranslationFile leaves the key-in.
            results = ScanTranslationFile(filename, errors, detail, interactive, showStatus, filelist)

            If Not scanningCanceled Then
                If Not results Is Nothing Then
                    If results.inValidFilename = True Then
                        mesg = "Invalid filename: " + filename + " encountered." + vbLf + vbLf + "No matching rule file"
                        If interactive = True Then
                            MsgBox(mesg, MsgBoxStyle.Critical)
                        Else
                            showClosingResults(mesg, SystemIcons.Information, (CloseDialogTime * 1000))

                        End If
                    Else
                        ' Here 100% means that no counted element sat on an inactive level, which
                        ' is the only test ScanTranslationFile applies.
                        If results.percent = 100 Then
                            mesg = "No elements found on legacy levels" + vbCrLf + _
                                "Number of Elements Scanned: " + results.numEntities.ToString()
                            If interactive = True Then
                                MsgBox(mesg, MsgBoxStyle.Information)
                            Else
                                showClosingResults(mesg, SystemIcons.Information, (CloseDialogTime * 1000))
                            End If

                        Else
                            mesg = "File: " + filename + vbLf + vbLf + _
                                    "Compliance: " & results.percent & "%"

                            If interactive = True Then
                                BuildTranslationDataGridView(filename, errors, results.percent, results.numErrors, results.numEntities, results.ruleFilename, results.isCriticalFile)
                            Else
                                showClosingResults(mesg, SystemIcons.Information, (CloseDialogTime * 1000))

                            End If

                        End If

                    End If

                End If
            End If
        Else
            MsgBox("Invalid Rule file detected, processing has stopped")
        End If
    End Sub
    ''' <summary>
    ''' Shows a form with just the reults on exit rather than a data grid
    ''' </summary>
    ''' <param name="message">Results of file scan/processing to display to user</param>
    ''' <param name="icon">Specific QC Icon</param>
    ''' <param name="waitTime">Time to display the message box to the user</param>
    ''' <remarks></remarks>
    Private Shared Sub showClosingResults(ByVal message As String, _
                                          ByVal icon As Icon, _
                                          ByVal waitTime As Integer)
        ' Shows a modeless frmClosing sized 10% larger than its label. For example, a 300 by 120
        ' label gives a 330 by 132 form. The calling thread then sleeps for waitTime milliseconds
        ' and disposes the form, doing no other work during the wait.
        Dim closeForm As New frmClosing
        closeForm.lblMessage.Text = message
        Dim width As Double = closeForm.lblMessage.Width
        Dim height As Double = closeForm.lblMessage.Height
        closeForm.Height = height + (height * 0.1)
        closeForm.Width = width + (width * 0.1)
        closeForm.Text = "QC Check"

        ' Update and Refresh paint the text before and after Show, so the message is drawn before
        ' the thread goes to sleep.
        closeForm.Update()
        closeForm.Refresh()

        closeForm.Show()
        closeForm.Refresh()

        Threading.Thread.Sleep(waitTime)
        closeForm.Dispose()
    End Sub




    ''' <summary>
    ''' Sets the rule label and the pass/fail verdict on a grid form. A folder failure overrides any
    ''' percentage. Otherwise percent is compared with the shared passFailPercentage: with a
    ''' threshold of 90, a percent of 89 reads Failed (&lt;90%) in red and 90 reads Passed
    ''' (&gt;=90%) in green.
    ''' </summary>
    Public Shared Sub SetQCStatusLabels(ByVal percent As Integer, _
                                        ByVal rule As String, _
                                        ByRef frmDataGrid As frmDataGridView, _
                                        ByVal isFileInCorrectFolderDetail As Boolean)

        frmDataGrid.LabelRulename.Text = "Rule: " + rule
        If isFileInCorrectFolderDetail = False Then
            frmDataGrid.lblCritical.Text = "QC Status: Failed (file not located in correct discipline folder)"
            frmDataGrid.lblCritical.ForeColor = Color.Red
        Else
            If percent < passFailPercentage Then
                frmDataGrid.lblCritical.Text = "QC Status: Failed (<" + passFailPercentage.ToString() + "%)"
                frmDataGrid.lblCritical.ForeColor = Color.Red

            Else
                frmDataGrid.lblCritical.Text = "QC Status: Passed (>=" + passFailPercentage.ToString() + "%)"
                frmDataGrid.lblCritical.ForeColor = Color.Green
            End If
        End If

    End Sub


    ''' <summary>
    ''' Build the data grid.  This will include all the error elements found in the file
    ''' </summary>
    ''' <param name="activeFilename">Filename in current MicroStation session.</param>
    ''' <param name="entityErrors">Dictionary containing error entity information </param>
    ''' <param name="percent">% correct as offical results </param>
    ''' <param name="errors">Total number of errors detected in file</param>
    ''' <param name="totalEntities">total entities scanned in file</param>
    ''' <param name="isCriticalFile">Boolean flag indicating if file passes/fails based on CClevel being all-specific</param>
    ''' <remarks></remarks>
    Public Shared Sub BuildDataGridView(ByVal activeFilename As String, _
                                        ByVal entityErrors As Dictionary(Of String, clsEntityErrorList), _
                                        ByVal percent As Integer, _
                                        ByVal errors As Integer, _
                                        ByVal totalEntities As Integer, _
                                        ByVal ruleFilename As String, _
                                        ByVal isCriticalFile As Boolean, _
                                        Optional ByVal isFileInCorrectFolderDetail As Boolean = True)

        ' Set once a warning about the error count has been shown, so at most one such message box
        ' appears per grid.
        Dim GotExceptions As Boolean = False

        Try
            Cursor.Current = Cursors.WaitCursor

            Dim qcDataGridView As New frmDataGridView

            ' The title uses the version of the assembly that defines frmDataGridView.
            Dim version As String = GetType(frmDataGridView).Assembly.GetName().Version.ToString()
            qcDataGridView.Text = "QC Inspector (v" + version + ")"

            ' SetQCStatusLabels below writes this same verdict again and adds the rule line.
            If isFileInCorrectFolderDetail = False Then
                qcDataGridView.lblCritical.Text = "QC Status: Failed (file not located in correct discipline folder)"
                qcDataGridView.lblCritical.ForeColor = Color.Red
            Else
                If percent < passFailPercentage Then
                    qcDataGridView.lblCritical.Text = "QC Status: Failed (<" + passFailPercentage.ToString() + "%)"
                    qcDataGridView.lblCritical.ForeColor = Color.Red

                Else
                    qcDataGridView.lblCritical.Text = "QC Status: Passed (>=" + passFailPercentage.ToString() + "%)"
                    qcDataGridView.lblCritical.ForeColor = Color.Green
                End If
            End If


            qcDataGridView.errorEntities = errors
            qcDataGridView.totalEntities = totalEntities
            qcDataGridView.activefilename = activeFilename
            qcDataGridView.rulefilename = ruleFilename

            ' Example: percent 87, errors 13 and totalEntities 100 give QC Compliance: 87%   (13
            ' error(s) out of 100 elements checked).
            qcDataGridView.lblStatus.Text = "QC Compliance: " + percent.ToString() + "%   (" + errors.ToString() + _
                                               " error(s) out of " + totalEntities.ToString() + " elements checked)"
            SetQCStatusLabels(percent, ruleFilename, qcDataGridView, isFileInCorrectFolderDetail)


            ' One buffer is reused for every row. Rows.Add copies its values into the new row's
            ' cells, so overwriting the buffer for the next row leaves earlier rows unchanged.
            ' Slots 0 to 8 hold the columns, and the tenth slot stays Nothing.
            Dim entityData(maxExceptions - 1) As String
            qcDataGridView.qcyear = QCYear

            ' Layout is suspended while up to maxErrorToProcess rows are added, and resumed just
            ' before the form is shown.
            qcDataGridView.SuspendLayout()
            qcDataGridView.DataGridView1.SuspendLayout()


            Dim errorEntList As New clsEntityErrorList

            Dim msg As New Bentley.DgnPlatformNET.NotifyMessageDetails(OutputMessagePriority.Info, "QC Building Error List", "QC Building Error List", NotifyTextAttributes.WindowDialog, OutputMessageAlert.Dialog)
            NotificationManager.OutputMessage(msg)


            Dim errorCount As Integer = 0
            Dim dataGridRow As Integer
            ' Hidden unless some error row comes from a model whose name ends with -3d.
            qcDataGridView.txtModelDetected.Visible = False

            ' The outer loop walks files, keyed by path. The inner loop walks that file's errors
            ' in dictionary order. TryGetValue fetches the same list that entityError.Value
            ' already holds.
            For Each entityError As KeyValuePair(Of String, clsEntityErrorList) In entityErrors
                entityErrors.TryGetValue(entityError.Key, errorEntList)
                'added code below to add total number of exceptions, not just number in the first exception list - name, level, color, etc
                Dim entityCountMin As Integer = 0
                For Each errorObject As clsEntityError In errorEntList.entErrors.Values
                    'Detect if too many errors to process data grid.
                    If errorEntList.entErrors.Values.Count > maxErrorToProcess And GotExceptions = False Then
                        GotExceptions = True
                        MsgBox("Current file contains over " & maxErrorToProcess & " errors" + vbLf + _
                               "For performance reasons QCInspector will process errors in batches of " & maxErrorToProcess)
                    End If
                    If errorObject.model.ToLower.EndsWith("-3d") Then
                        qcDataGridView.txtModelDetected.Visible = True

                    End If
                    errorCount = errorCount + 1
                    ' Columns in order are model, element type, invalid level, color, weight, line
                    ' style, element ID, file path and feature definition. In detail runs objType
                    ' looks like msdElementTypeLine (Road), which is shown as Line (Road).
                    entityData(0) = errorObject.model
                    entityData(1) = errorObject.objType.Replace("msdElementType", "")
                    entityData(2) = errorObject.invalidlayer
                    entityData(3) = errorObject.invalidColor
                    entityData(4) = errorObject.invalidWeight
                    entityData(5) = errorObject.invalidLineType
                    ' The ID is the high and low parts written one after the other as text. For
                    ' example, High 0 and Low 4521 give 04521.
                    entityData(6) = errorEntList.entErrors.Keys(entityCountMin).High.ToString + errorEntList.entErrors.Keys(entityCountMin).Low.ToString
                    entityData(7) = entityError.Key.ToString
                    entityData(8) = errorObject.featureDefinition.Replace(">~Lin", "")

                    ' Rows.Add returns the index of the new row, which is used just below to
                    ' colour that row.
                    dataGridRow = qcDataGridView.DataGridView1.Rows.Add(entityData)

                    If errorObject.model.ToLower.EndsWith("-3d") Then
                        ' Rows from -3d models get an orange background, matching the note made
                        ' visible through txtModelDetected.
                        qcDataGridView.DataGridView1.Rows(dataGridRow).DefaultCellStyle.BackColor = Color.FromArgb(255, 192, 128)
                    End If

                    entityCountMin = entityCountMin + 1

                    ' Checked after the row is added. The grid therefore stops on the row that
                    ' takes the running total, counted across all files, past maxErrorToProcess.
                    If errorCount > maxErrorToProcess Then
                        GotExceptions = True
                        Exit For
                    End If
                Next
                ' Leaves the file loop as well, so later files get no rows.
                If errorCount > maxErrorToProcess Then
                    If Not GotExceptions Then
                        MsgBox("Current file contains " & entityErrors.Count & " errors" + vbLf + _
                               "For performance reasons QCInspector will process errors in batches of " & maxErrorToProcess)
                    End If
                    Exit For
                End If
            Next
            ' Replaces the building message in the message center once the rows are in place.
            Dim clearNotifyMessageDeets As New Bentley.DgnPlatformNET.NotifyMessageDetails(OutputMessagePriority.Info, "QC Scanning Complete", "QC Scanning Complete", NotifyTextAttributes.WindowDialog, OutputMessageAlert.Dialog)
            NotificationManager.OutputMessage(clearNotifyMessageDeets)


            qcDataGridView.DataGridView1.ResumeLayout()
            qcDataGridView.ResumeLayout()
            qcDataGridView.Show()


            Cursor.Current = Cursors.Default

        Catch ex As System.Exception
            Cursor.Current = Cursors.Default
            MsgBox("Could not build list of errors" + vbLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Build the data grid for legacy scans.  This will include all the error elements found in the file
    ''' </summary>
    ''' <param name="activeFilename">Filename in current MicroStation session.</param>
    ''' <param name="entityErrors">Dictionary containing error entity information </param>
    ''' <param name="percent">% correct as offical results </param>
    ''' <param name="errors">Total number of errors detected in file</param>
    ''' <param name="totalEntities">total entities scanned in file</param>
    ''' <param name="isCriticalFile">Boolean flag indicating if file passes/fails based on CClevel being all-specific</param>
    ''' <remarks></remarks>
    Public Shared Sub BuildTranslationDataGridView(ByVal activeFilename As String, _
                                        ByVal entityErrors As Dictionary(Of String, clsEntityErrorList), _
                                        ByVal percent As Integer, _
                                        ByVal errors As Integer, _
                                        ByVal totalEntities As Integer, _
                                        ByVal ruleFilename As String, _
                                        ByVal isCriticalFile As Boolean)

        Dim GotExceptions As Boolean = False

        Try
            Cursor.Current = Cursors.WaitCursor
            Dim qcDataGridView As New frmTranslationGridView
            ' The legacy grid shows a critical or non-critical status taken from the file's rule
            ' type, not a pass/fail verdict.
            If isCriticalFile = True Then
                qcDataGridView.lblCritical.Text = "Critical File Status: Critical"
            Else
                qcDataGridView.lblCritical.Text = "Critical File Status: Non-Critical"
            End If

            qcDataGridView.errorEntities = errors
            qcDataGridView.totalEntities = totalEntities
            qcDataGridView.activefilename = activeFilename
            qcDataGridView.rulefilename = ruleFilename
            qcDataGridView.Text = "QC Legacy (v" + My.Application.Info.Version.ToString() + ")"
            ' Example: errors 4, totalEntities 250 and rule R give Legacy Levels: 4 elements out
            ' of 250 elements checked, with Rule: R on a second line.
            qcDataGridView.lblStatus.Text = "Legacy Levels: " + errors.ToString() + " elements out of " + totalEntities.ToString() + " elements checked" + vbCrLf + _
                                                "Rule: " + ruleFilename


            ' Five columns are filled: model, element type, inactive level, element ID and file
            ' path. The sixth slot stays Nothing.
            Dim entityData(5) As String
            qcDataGridView.qcyear = QCYear

            qcDataGridView.SuspendLayout()
            qcDataGridView.DataGridView1.SuspendLayout()


            Dim errorEntList As New clsEntityErrorList

            Dim msg As New Bentley.DgnPlatformNET.NotifyMessageDetails(OutputMessagePriority.Error, "QC Building Error List", "QC Building Error List", NotifyTextAttributes.WindowDialog, OutputMessageAlert.Dialog)
            NotificationManager.OutputMessage(msg)


            Dim errorCount As Integer = 0


            For Each entityError As KeyValuePair(Of String, clsEntityErrorList) In entityErrors
                entityErrors.TryGetValue(entityError.Key, errorEntList)
                'added code below to add total number of exceptions, not just number in the first exception list - name, level, color, etc
                Dim entityCountMin As Integer = 0
                For Each errorObject As clsEntityError In errorEntList.entErrors.Values
                    'Detect if too many errors to process data grid.
                    If errorEntList.entErrors.Values.Count > maxErrorToProcess And GotExceptions = False Then
                        GotExceptions = True
                        MsgBox("Current file contains over " & maxErrorToProcess & " errors" + vbLf + _
                               "For performance reasons QCInspector will process errors in batches of " & maxErrorToProcess)
                    End If
                    errorCount = errorCount + 1
                    entityData(0) = errorObject.model
                    entityData(1) = errorObject.objType.Replace("msdElementType", "")
                    entityData(2) = errorObject.invalidlayer
                    entityData(3) = errorEntList.entErrors.Keys(entityCountMin).High.ToString + errorEntList.entErrors.Keys(entityCountMin).Low.ToString
                    entityData(4) = entityError.Key.ToString


                    qcDataGridView.DataGridView1.Rows.Add(entityData)

                    entityCountMin = entityCountMin + 1

                    ' The same cap as the main grid. Counting runs across files and stops after
                    ' the row that takes the total past maxErrorToProcess.
                    If errorCount > maxErrorToProcess Then
                        GotExceptions = True
                        Exit For
                    End If
                Next
                If errorCount > maxErrorToProcess Then
                    If Not GotExceptions Then
                        MsgBox("Current file contains " & entityErrors.Count & " errors" + vbLf + _
                               "For performance reasons QCInspector will process errors in batches of " & maxErrorToProcess)
                    End If
                    Exit For
                End If
            Next
            Dim clearNotifyMessageDeets As New Bentley.DgnPlatformNET.NotifyMessageDetails(OutputMessagePriority.Error, "QC Error List Complete", "QC Error List Complete", NotifyTextAttributes.WindowDialog, OutputMessageAlert.Dialog)
            NotificationManager.OutputMessage(clearNotifyMessageDeets)
            ' Also posts a temporary message in the left area of the status bar.
            m_App.ShowTempMessage(MsdStatusBarArea.msdStatusBarAreaLeft, "QC Finished Building Error List")

            qcDataGridView.DataGridView1.ResumeLayout()
            qcDataGridView.ResumeLayout()
            qcDataGridView.Show()

            Cursor.Current = Cursors.Default

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            MsgBox("Could not build list of errors" + vbLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Load files to scan and start processing the files
    ''' </summary>
    ''' <param name="filelist">String list containing all files to be processed</param>
    ''' <param name="results">Dictionary object containing all qc results</param>
    ''' <param name="errors">Ddictionary containing all errors</param>
    ''' <param name="detailedReport">Boolean flag indicating if report is individual files/entity level errors or an overall summary report</param>
    ''' <param name="openGraphical">If True then open the file graphically rather than in OpenForProgram mode.  This is temporary until we enable processing of
    '''grahpical tasks on reference attachments, cell part files</param>
    ''' <remarks></remarks>
    Public Shared Sub ProcessFiles(ByVal filelist As List(Of String), _
                                   ByRef results As Dictionary(Of String, clsFileError), _
                                   ByRef errors As Dictionary(Of String, clsEntityErrorList), _
                                   ByVal detailedReport As Boolean, _
                                   ByVal openGraphical As Boolean)

        ' Callers pass a non-empty list. The bar runs from 1 to filelist.Count, and Value is set
        ' to 1 before the loop, so the bar also needs Maximum to be at least 1.
        scanningCanceled = False
        Dim progress As New frmProgress
        progress.progBar.Minimum = 1
        progress.progBar.Maximum = filelist.Count
        progress.progBar.Value = 1
        progress.lblCurrentFilename.Text = ""
        progress.lblFileOfNumber.Text = ""
        progress.Refresh()
        progress.Refresh()
        progress.Show()

        ' results gains one entry for each path for which ScanFile returns a summary. errors gains
        ' entries only through ScanFile, for files that have errors.
        Dim fileitem As clsFileError
        Dim filelistByLine As New List(Of String)

        Dim counter As Integer = 0

        For Each f In filelist
            ' cancelScan is read once per file, so a click takes effect only after the current
            ' file finishes.
            If progress.cancelScan Then
                scanningCanceled = True
                Exit For
            End If


            counter = counter + 1
            ' scanningCanceled may also have been set inside the previous ScanFile by the
            ' per-model widget. In that case the loop keeps running but skips every remaining
            ' file.
            If Not scanningCanceled Then
                progress.progBar.Value = counter

                progress.lblCurrentFilename.Text = "Scanning file: " + f
                progress.lblFileOfNumber.Text = "File " & counter & " of " & filelist.Count

                Dim messageWidth As Integer = progress.lblCurrentFilename.Size.Width
                ' Widens the form to 110% of the label when the path text is wider than the form.
                ' For example, a 700-pixel label widens the form to 770 pixels.
                If progress.Width < messageWidth Then
                    progress.Width = (messageWidth * 1.1)
                End If


                progress.progBar.Refresh()
                progress.Refresh()
                ' DoEvents lets the progress form repaint and register a cancel click before the
                ' blocking scan starts.
                System.Windows.Forms.Application.DoEvents()
                currentfilename = f

                ' interactive False and showStatus False mean that every file other than the
                ' active one is opened by ScanFile and no per-model widget appears. filelistByLine
                ' is shared by all files.
                fileitem = ScanFile(f, errors, detailedReport, False, False, filelistByLine, openGraphical)

                If Not fileitem Is Nothing Then
                    ' Keyed by path, and Dictionary.Add throws on a repeated key, so each path may
                    ' appear only once in filelist.
                    results.Add(f, fileitem)
                End If

            End If
        Next
        progress.Close()
        progress.Dispose()
    End Sub


    ''' <summary>
    ''' Scan the DGN file and find both model level & elements in the design that are not on the base layer names
    ''' </summary>
    ''' <param name="filename">Name of the file to be scanned</param>
    ''' <param name="fileEntityErrors">Dictionary containing error information by entity id</param>
    ''' <param name="detailReport">Boolean flag indicating if report is individual files/entity level errors or an overall summary report</param>
    ''' <param name="interactive">Boolean flag indicating if file is scanned 1 at a time from QC Check or QC Quick grom within microstation or QcInspector</param>
    ''' <param name="showStatus">Flag to determine whether to display the status bar/localized processing</param>
    ''' <param name="strlist">String list that keeps track of scanned files</param>
    ''' <param name="openGraphical">If True then open the file graphically rather than in OpenForProgram mode.  This is temporary until we enable processing of
    '''grahpical tasks on reference attachments, cell part files</param>
    ''' <remarks></remarks>
    Public Shared Function ScanFile(ByVal filename As String,
                                    ByRef fileEntityErrors As Dictionary(Of String, clsEntityErrorList),
                                    ByVal detailReport As Boolean,
                                    ByVal interactive As Boolean,
                                    ByVal showStatus As Boolean,
                                    ByRef strlist As List(Of String),
                                    Optional ByVal openGraphical As Boolean = False) As clsFileError
        ' The file name with its extension and without its folder drives the level list, mask and
        ' rule lookups. The full path is used for the folder check, the hash, the exception file
        ' location and opening the file.
        Dim fi As New FileInfo(filename)

        Dim levelList As New List(Of Domain.ConnectLevelData)
        Try

            ' On failure the message is shown and scanning continues with an empty list. That
            ' leaves validLevelNames and validLevelNumbers empty, so only cached levels or rule
            ' open can let an element's level pass.
            levelList = PELTELIN.CADD.Standards.Levels.GetConnectLevelsByFileName(fi.Name, True)
        Catch ex As System.Exception
            MessageBox.Show(ex.Message)
        End Try


        Dim validLevelNames As New List(Of String)
        Dim validLevelNumbers As New List(Of String)

        ' Names keep their stored case and are compared exactly in Check2DModel and Check3DModel.
        ' Numbers are kept as text.
        For Each lvl As Domain.ConnectLevelData In levelList
            validLevelNames.Add(lvl.LevelName)
            validLevelNumbers.Add(lvl.LevelNumber)
        Next

        Dim modelerrors As Integer = 0
        Dim modelentities As Integer = 0
        Dim inValidModelLayers As Boolean = False

        Dim lastmodified As String = ""
        Dim lastSavedBy As String = ""
        Dim sha1 As String = String.Empty

        Dim entErrorList As New clsEntityErrorList

        Try

            Dim fileinfo As New FileInfo(filename)
            If fileinfo.Exists Then
                ' The timestamp uses the current culture's short date and long time. The timestamp
                ' and the hash stay empty when the file is missing or reading it fails.
                lastmodified = fileinfo.LastWriteTime.ToShortDateString() + " " + fileinfo.LastWriteTime.ToLongTimeString

                sha1 = PELTELIN.CADD.Common.Utilities.GetFormattedSHA1HashCode(filename)
            End If
        Catch ex As Exception
        End Try


        modelerrors = 0
        modelentities = 0

        Dim mask As String = fi.Name
        Dim maskName As String = Files.GetFileMask(mask)
        Dim rule As String = Files.GetRuleName(mask)
        Dim fileInCorrectFolder As Boolean = False
        Dim isFileInCorrectFolderDetail As Boolean = False
        ' Detailed reports always scan, even outside the discipline folder, and keep the folder
        ' result in isFileInCorrectFolderDetail. Summary scans let the folder check decide
        ' whether the file is scanned at all, and keep its result there too.
        If detailReport Then
            fileInCorrectFolder = True
            isFileInCorrectFolderDetail = Files.IsFileInCorrectDirectory(filename.ToLower())
        Else
            fileInCorrectFolder = Files.IsFileInCorrectDirectory(filename.ToLower())
            isFileInCorrectFolderDetail = fileInCorrectFolder
        End If
        Dim ruleFound As Boolean = False

        ' In Visual Basic a Nothing string equals String.Empty, so both tests accept the same
        ' values. With no rule, the file is also treated as outside its folder, which routes it to
        ' the invalid-filename result below.
        If Not rule = Nothing AndAlso Not rule = String.Empty Then
            ruleFound = True
        Else
            fileInCorrectFolder = False
        End If


        Dim dgnFile As MicroStationDGN.DesignFile = Nothing
        ' The active design file is reused when interactive is True or when the path matches it
        ' without regard to case. Any other path is opened, and a failure to open it returns the
        ' fallback record below.
        If Not filename.ToLower() = m_App.ActiveDesignFile.FullName.ToLower() AndAlso Not interactive Then
            Try
                If openGraphical = False Then
                    ' Opened for program access. The element dependency update and the one-second
                    ' pause both run before any model is read.
                    dgnFile = m_App.OpenDesignFileForProgram(filename, True)
                    Call m_App.CommandState.UpdateElementDependencyState
                    Threading.Thread.Sleep(1000)
                Else
                    dgnFile = m_App.OpenDesignFile(filename, True)
                End If
            Catch ex As System.Exception
                ' A file that cannot be opened is reported as corrupt or access denied, and the
                ' batch goes on with the next file.
                Dim fileerror As New clsFileError
                fileerror.inValidFilename = True
                fileerror.numEntities = -1
                fileerror.numErrors = -1
                fileerror.ruleFilename = If(ruleFound, rule, "None")
                fileerror.lastModifiedDate = lastmodified
                ' BuildReport looks for the word corrupted in lastSavedBy for the HTML report and
                ' corrupt for the text report, so it prints an open failure here rather than an
                ' invalid-filename line.
                fileerror.lastSavedBy = "(file corrupted or access denied)"
                fileerror.fileHash = sha1
                Return fileerror
            End Try
        Else
            dgnFile = m_App.ActiveDesignFile
        End If
        ' The version numbers and the last-saved user are read before the possible early close on
        ' the lines below.
        Dim majorversion As Integer = dgnFile.FormatMajorVersion
        Dim minorversion As Integer = dgnFile.FormatMinorVersion
        Try
            lastSavedBy = dgnFile.LastSavedBy
        Catch
            lastSavedBy = "(unknown)"
        End Try
        ' A file that is not scanned is closed here when it was opened for program access.
        If Not (ruleFound AndAlso fileInCorrectFolder) AndAlso dgnFile IsNot m_App.ActiveDesignFile Then dgnFile.Close()

        ' Scanning happens only when a rule exists and the folder check allows it. The layer
        ' caches below are created once per file and shared by all its models, so a level judged
        ' in one model is reused in the next.
        If ruleFound = True AndAlso fileInCorrectFolder Then

            Dim elementExceptions As New List(Of ruleExceptions)
            Dim namedExceptions As New Dictionary(Of String, exceptionEntry)

            Try

                ' Fills elementExceptions from eng_data\<rule>_exception.csv beside the design
                ' file. A missing folder or file leaves the list empty.
                loadExceptions(rule, filename, elementExceptions)

                modelerrors = 0
                modelentities = 0

                Dim validModelLayers As New List(Of String)
                Dim inValidModelLayerList As New List(Of String)
                Dim criticalLayers As New Dictionary(Of String, Integer)
                Dim criticalLayerNumbers As New List(Of Integer)

                For Each model As MicroStationDGN.ModelReference In dgnFile.Models

                    If Not scanningCanceled Then

                        ' Attachments are skipped, so elements are counted only in the file's own
                        ' models. A canceled run skips the remaining models.
                        If model.IsAttachment = False Then

                            ' modelerrors, modelentities and inValidModelLayers accumulate across
                            ' models by reference. entErrorList and namedExceptions gather
                            ' per-element errors and matched exceptions for the whole file.
                            scanModel(model, validModelLayers, inValidModelLayerList, levelList, validLevelNames, _
                                      validLevelNumbers, criticalLayers, criticalLayerNumbers, _
                                      maskName, detailReport, modelerrors, modelentities, _
                                      inValidModelLayers, entErrorList, model.Name, rule, elementExceptions, namedExceptions, interactive, showStatus, strlist)

                        End If
                    End If
                Next

            Catch ex As System.Exception
                ' An exception stops the remaining models of this file, and the counts gathered up
                ' to that point still build the result below.
                MessageBox.Show(ex.Message)
                Debug.Print("Error in uStnQCInspector.ScanFile routine")
            End Try
            ' A file opened for program access is closed once its models are scanned.
            If dgnFile IsNot m_App.ActiveDesignFile Then dgnFile.Close()
            Dim fileerror As New clsFileError
            ' isCriticalFile depends only on the file mask, not on anything found in the scan.
            If Files.IsCriticalFile(maskName) Then
                fileerror.isCriticalFile = True
            Else
                fileerror.isCriticalFile = False
            End If

            Dim versionSuffix As String = String.Empty

            If Not majorversion >= 8 Then
                versionSuffix = " (v" & majorversion & ")"

            Else
                If minorversion.ToString().StartsWith("1") Then
                    versionSuffix = " (SelectSeries)"
                Else
                    If minorversion.ToString().StartsWith("2") Then
                        versionSuffix = " (CONNECT)"
                    Else
                        versionSuffix = " (v" & majorversion & ")"

                    End If

                End If
            End If

            fileerror.numEntities = modelentities
            fileerror.numErrors = modelerrors
            fileerror.lastSavedBy = lastSavedBy
            ' Example: a file with major 8 and minor 2 gets its write timestamp followed by   File
            ' version: 8.2.
            fileerror.lastModifiedDate = lastmodified & "  File version: " + majorversion.ToString() + "." + minorversion.ToString()
            fileerror.ruleFilename = rule
            ' Named exceptions matched during the scan travel with the result into both report
            ' formats.
            fileerror.fileExceptions = namedExceptions
            fileerror.fileHash = sha1
            fileerror.isFileInCorrectFolderDetail = isFileInCorrectFolderDetail
            ' Errors with no counted elements give 100. Otherwise percent = floor((1 -
            ' floor(errors / entities * 10000) / 10000) * 100). For 3 errors in 7 elements,
            ' 3/7*10000 = 4285.7 floors to 4285, and 1 - 0.4285 = 0.5715, giving 57. A non-zero
            ' count that still works out to 100, such as 1 error in 100000, becomes 99, and errors
            ' equal to entities give 0.
            If modelerrors > 0 And modelentities = 0 Then
                fileerror.percent = 100
            ElseIf modelerrors > 0 And Not modelerrors = modelentities Then
                Dim cs As Double = (1 - (Int(modelerrors / modelentities * 10000) / 10000)) * 100
                Dim percent As Integer = CInt(Int(cs))
                If percent = 100 Then
                    fileerror.percent = 99
                Else
                    fileerror.percent = percent
                End If
                fileerror.inValidLayersPresent = inValidModelLayers
            ElseIf modelerrors > 0 And modelerrors = modelentities Then
                fileerror.percent = 0
            Else

                fileerror.percent = 100

            End If

            ' The per-element list is added under the full path whenever there are errors. In
            ' summary runs the list stays empty and only the count matters.
            If modelerrors > 0 Then
                fileEntityErrors.Add(filename, entErrorList)
            End If
            Return fileerror
        ElseIf Not ruleFound AndAlso Not fileInCorrectFolder Then
            ' No rule: reported as an invalid filename with -1 counts and rule None. The file was
            ' already closed above unless it is the active one.
            Dim fileerror As New clsFileError
            fileerror.inValidFilename = True
            fileerror.percent = 0
            fileerror.numEntities = -1
            fileerror.numErrors = -1
            fileerror.ruleFilename = "None"
            fileerror.lastModifiedDate = lastmodified
            fileerror.lastSavedBy = lastSavedBy
            fileerror.fileHash = sha1
            fileerror.isFileInCorrectFolderDetail = isFileInCorrectFolderDetail
            Return fileerror
        ElseIf ruleFound And Not fileInCorrectFolder Then
            ' Rule found but the folder check failed: the counts are -1 and isFileInCorrectFolder
            ' marks the reason. Detail runs never reach this branch, because they force the folder
            ' flag true.
            Dim fileerror As New clsFileError
            fileerror.inValidFilename = False
            fileerror.percent = 0
            fileerror.numEntities = -1
            fileerror.numErrors = -1
            fileerror.ruleFilename = rule
            fileerror.lastModifiedDate = lastmodified
            fileerror.lastSavedBy = lastSavedBy
            fileerror.isFileInCorrectFolder = False
            fileerror.fileHash = sha1
            fileerror.isFileInCorrectFolderDetail = isFileInCorrectFolderDetail

            Return fileerror
        Else
            levelList.Clear()
            validLevelNames.Clear()
            validLevelNumbers.Clear()

            entErrorList.entErrors.Clear()
            dgnFile.Close()
            Return Nothing

        End If

    End Function

    ''' <summary>
    ''' Returns 0 when the file does not exist. Otherwise it returns the SHA-1 of the whole file as
    ''' upper-case hex: a 20-byte digest gives 40 hex digits in five dash-separated groups of eight.
    ''' An empty file takes the fixed constant instead of being hashed.
    ''' </summary>
    Public Shared Function CalcHash(ByRef sFilePath As String) As String
        Dim SHA1 As New Security.Cryptography.SHA1CryptoServiceProvider
        Dim fi As New FileInfo(sFilePath)
        If Not fi.Exists Then
            Return "0"

        End If
        ' Opened read-only, and the whole stream is passed to ComputeHash.
        Dim oFStream As IO.Stream = New IO.FileStream(sFilePath, IO.FileMode.Open, IO.FileAccess.Read)
        Dim sHash As String
        If fi.Length > 0 Then
            Dim bHash As Byte() = SHA1.ComputeHash(oFStream)
            sHash = UCase(ToHexString(bHash))
        Else
            'hash code for an empty file!!
            sHash = "DA39A3EE-5E6B4B0D-3255BFEF-95601890-AFD80709"
        End If
        oFStream.Close()


        Return UCase(sHash)
    End Function


    Private Shared Function ToHexString(ByVal bytes As Byte()) As String
        Dim sHash As String = ""
        Dim s As String
        ' Hex() returns a single digit for values below 16,
        ' so we have to specify 2 hex digits for each byte;
        ' a dash is inserted after every 4 bytes
        For i As Integer = 0 To bytes.Length - 1
            ' i >= 4 excludes the first byte, so for 20 bytes a dash goes before bytes 4, 8, 12
            ' and 16.
            If i >= 4 And i Mod 4 = 0 Then
                sHash = sHash & "-"
            End If

            ' Example: Hex(10) gives A, which is written as 0A, while Hex(255) gives FF and is
            ' kept as it is.
            s = Hex(bytes(i))
            If Len(s) = 1 Then
                sHash = sHash & "0" & s
            Else
                sHash = sHash & s
            End If
        Next
        Return sHash
    End Function


    ''' <summary>
    ''' Check each model in the loaded dgn file
    ''' </summary>
    ''' <param name="modref">modelrefence to be processed in this method</param>
    ''' <param name="validModelLayers">valid layers for the file</param>
    ''' <param name="inValidModelLayers">Invalid layers found in model</param>
    ''' <param name="levelList">List of LevelData objects for current file expansion type</param>
    ''' <param name="validLevelNames">List of valid level names to file</param>
    ''' <param name="validLevelNumbers">List of valid level numbers to file</param>
    ''' <param name="criticalLayers">Critical layers detected encountered in file</param>
    ''' <param name="criticalLayerNumbers">Numbers of critical layers attributed to file.</param>
    ''' <param name="basefilename">file mask</param>
    ''' <param name="detailReport">Flag to show detail report</param>
    ''' <param name="errorcount"># of errors found in file</param>
    ''' <param name="entityCount">Number of elements scanned in file</param>
    ''' <param name="invalidLayerEncountered">True if invalid layer was checked and found in file</param>
    ''' <param name="entErrorList">Error list</param>
    ''' <param name="rule">Rulename for file type</param>
    ''' <param name="interactive">Boolean flag indicating if scanning interactively within MicroStation or DGN Inspector</param>
    ''' <param name="strList">List of files encountered</param>
    ''' <remarks></remarks>
    Private Shared Sub scanModel(ByVal modref As MicroStationDGN.ModelReference,
                                 ByVal validModelLayers As List(Of String),
                                 ByVal inValidModelLayers As List(Of String),
                                 ByRef levelList As List(Of Domain.ConnectLevelData),
                                 ByRef validLevelNames As List(Of String),
                                 ByRef validLevelNumbers As List(Of String),
                                 ByVal criticalLayers As Dictionary(Of String, Integer),
                                 ByVal criticalLayerNumbers As List(Of Integer),
                                 ByVal basefilename As String,
                                 ByVal detailReport As Boolean,
                                 ByRef errorcount As Integer,
                                 ByRef entitycount As Integer,
                                 ByRef invalidLayerEncountered As Boolean,
                                 ByRef entErrorList As clsEntityErrorList,
                                 ByVal layoutname As String,
                                 ByRef rule As String,
                                 ByRef exceptionList As List(Of ruleExceptions),
                                 ByRef fileExceptions As Dictionary(Of String, exceptionEntry),
                                 ByRef interactive As Boolean,
                                 ByVal showStatus As Boolean,
                                 ByRef strlist As List(Of String))

        ' Walks one model's elements and hands each one to CheckElements, passing the caches and
        ' accumulators down unchanged. The loop stops early when the widget's cancel flag is set,
        ' and the whole run is then marked as canceled.
        Dim elemEnum As Bentley.Interop.MicroStationDGN.ElementEnumerator = Nothing
        Try
            Dim index As Integer = 0

            Dim screenWidget As New frmLayerLoading

            elemEnum = BuildElementEnumerator(modref)
            screenWidget.Label1.Text = "Scanning Model: " & modref.Name
            screenWidget.Refresh()
            ' The widget is shown only for interactive or status runs, but its cancel flag is
            ' polled in every case.
            If interactive Or showStatus Then
                screenWidget.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            While elemEnum.MoveNext AndAlso Not screenWidget.mycancel

                ' isCellSubElement is passed as a fresh False for each top-level element, and
                ' CheckElements sets it while it walks a cell's sub-elements. The name passed last
                ' is the model's design file name.
                CheckElements(elemEnum.Current, modref, index, entitycount, inValidModelLayers, validModelLayers, validLevelNames, validLevelNumbers,
                              criticalLayers, criticalLayerNumbers, levelList, detailReport, exceptionList, entErrorList, errorcount, fileExceptions, False, rule, modref.DesignFile.Name)

                ' CheckElements also advances index for each non-cell graphical element, so index
                ' is not a plain element position.
                index += 1
            End While

            If screenWidget.mycancel Then
                scanningCanceled = True
            End If

            If interactive Or showStatus Then
                screenWidget.Close()
            End If
            screenWidget.Dispose()

        Catch e As NullReferenceException
            ' Only NullReferenceException is caught here. Any other exception leaves the method
            ' and is caught by the Try in ScanFile, which then skips the file's remaining models.
            Debug.Print("Exception thrown in KeyinCommands.scanModel" & vbCrLf & e.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Checks one element and, for a cell, each of its sub-elements recursively. Every element
    ''' visited, cell headers included, adds one to entityCount, so a cell with three simple
    ''' sub-elements counts as four. Non-graphical elements are counted but not checked. A wrong
    ''' element that no named exception covers adds one to errorCount and, in detail runs, an entry
    ''' keyed by element ID. A covered element is counted as a named exception occurrence instead.
    ''' </summary>
    Private Shared Sub CheckElements(ByRef element As MicroStationDGN.Element,
                                     ByRef modRef As MicroStationDGN.ModelReference,
                                     ByRef curElementIndex As Integer,
                                     ByRef entityCount As Integer,
                                     ByRef inValidModelLayers As List(Of String),
                                     ByRef validModelLayers As List(Of String),
                                     ByRef validLevelNames As List(Of String),
                                     ByRef validLevelNumbers As List(Of String),
                                     ByRef criticalLayers As Dictionary(Of String, Integer),
                                     ByRef criticalLayerNumbers As List(Of Integer),
                                     ByRef levelList As List(Of Domain.ConnectLevelData),
                                     ByRef detailReport As Boolean,
                                     ByRef exceptionList As List(Of ruleExceptions),
                                     ByRef entErrorList As clsEntityErrorList,
                                     ByRef errorCount As Integer,
                                     ByRef fileExceptions As Dictionary(Of String, exceptionEntry),
                                     ByRef isCellSubElement As Boolean,
                                     ByRef rule As String,
                                     ByRef filename As String)

        entityCount = entityCount + 1

        'recursive call for cell element
        If element.IsGraphical = True Then
            If element.IsCellElement = True Then
                Dim cell As MicroStationDGN.CellElement = DirectCast(element, MicroStationDGN.CellElement)
                Dim subelems As MicroStationDGN.ElementEnumerator = cell.GetSubElements
                ' Set before recursing, so every sub-element, nested or not, is checked as a cell
                ' sub-element.
                isCellSubElement = True
                While subelems.MoveNext()
                    Dim subElement As MicroStationDGN.Element = subelems.Current
                    CheckElements(subElement, modRef, curElementIndex, _
                                   entityCount, inValidModelLayers, _
                                   validModelLayers, validLevelNames, _
                                   validLevelNumbers, criticalLayers, _
                                   criticalLayerNumbers, levelList, _
                                   detailReport, exceptionList, _
                                   entErrorList, errorCount, fileExceptions, _
                                   isCellSubElement, rule, filename)
                End While

            Else
                'Fix any corrupted levels if needed
                Dim lvl As MicroStationDGN.Level = element.Level
                ' Runs before the level reads below. It may replace a missing level with Default
                ' and rewrite the element, and it updates lvl through its ByRef parameter.
                FixCorruptElements(element, lvl, modRef)
                ' Counts only non-cell graphical elements.
                curElementIndex += 1
                Try
                    'element level exists, process element

                    Dim currentlevelname As String = String.Empty
                    ' The level name is read directly first and then replaced by lvl's name when
                    ' lvl is set. If both reads fail, the name stays empty.
                    Try
                        currentlevelname = element.Level.Name
                    Catch ex As Exception

                    End Try

                    If Not lvl Is Nothing Then
                        currentlevelname = lvl.Name
                    End If

                    Dim wrong As Boolean = False

                    Dim openfilehasexceptions As Boolean = False

                    Dim exceptionEntry As New ruleExceptions


                    Dim err As New clsEntityError

                    ' Elements on _civil_construction, in any case, are counted but never judged.
                    If Not currentlevelname.ToLower() = "_civil_construction" Then
                        ' The check set is chosen by model name. A name ending in -3d, in any
                        ' case, gets the 3D naming rules, and every other model gets the 2D rules.
                        ' Any exception inside either check is discarded, leaving wrong as it
                        ' stood at that moment.
                        If modRef.Name.ToLower().EndsWith("-3d") Then
                            Try
                                Check3DModel(element, currentlevelname, err, wrong, inValidModelLayers, validModelLayers,
                                         validLevelNames, validLevelNumbers, criticalLayers, criticalLayerNumbers,
                                         levelList, detailReport, exceptionList, exceptionEntry, openfilehasexceptions,
                                         isCellSubElement, rule)
                            Catch ex As System.Exception

                            End Try
                        Else
                            Try
                                Check2DModel(element, currentlevelname, err, wrong,
                                             inValidModelLayers, validModelLayers,
                                             validLevelNames, validLevelNumbers,
                                             criticalLayers, criticalLayerNumbers,
                                             levelList, detailReport, exceptionList, exceptionEntry, openfilehasexceptions, isCellSubElement, rule)
                            Catch ex As System.Exception

                            End Try

                        End If



                        Try
                            If wrong Then

                                ' A second exception lookup. For top-level elements it lets a
                                ' matching named exception cancel an error found by the 3D naming
                                ' rule or by the by-level checks. Cell sub-elements never match,
                                ' so their errors always stand.
                                If Not exceptionOverides(exceptionList, element, exceptionEntry, isCellSubElement) Then
                                    err.isCellSubElement = isCellSubElement
                                    If isCellSubElement Then
                                        Try
                                            If detailReport Then

                                                ' objType reads type [Cell sub-element]  (level)
                                                ' here and type (level) otherwise. BuildReport
                                                ' strips the closing parenthesis to append the model
                                                ' name.
                                                err.objType = element.Type.ToString() + " [Cell sub-element]  (" + element.Level.Name + ")"
                                            End If
                                        Catch ex As Exception
                                        End Try

                                    Else
                                        If detailReport Then
                                            err.objType = element.Type.ToString() + " (" + element.Level.Name + ")"
                                        End If
                                    End If

                                    If detailReport Then
                                        err.model = modRef.Name
                                    End If

                                    If detailReport Then
                                        ' Only detail runs keep the entry. Summary runs keep just
                                        ' the count.
                                        entErrorList.entErrors.Add(element.ID, err)
                                    End If

                                    errorCount = errorCount + 1

                                Else
                                    ' The exception cancels this element's error, and the element
                                    ' is counted as an exception occurrence instead.
                                    openfilehasexceptions = True
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                    Try
                        ' Set either by Check2DModel or Check3DModel on a matched exception or by
                        ' the override branch above. Each occurrence adds one to that named
                        ' exception's count.
                        If openfilehasexceptions Then
                            recordException(fileExceptions, exceptionEntry)
                        End If
                    Catch ex As Exception
                    End Try

                Catch ex As Exception

                    ' Any exception not caught by the inner Try blocks shows a message box for
                    ' this element, and the scan moves on to the next element.
                    MsgBox("Exception thrown in KeyinCommands.scanModel: " & ex.Message)

                End Try

            End If
        End If

    End Sub


    'Recurrsive call to process nested cell header elements
    Private Shared Sub RecurseCellElements(ByVal cell As MicroStationDGN.CellElement,
                                           ByVal rule As String)


        Dim subelems As MicroStationDGN.ElementEnumerator = cell.GetSubElements
        While subelems.MoveNext()
            If subelems.Current.IsCellElement Then
                RecurseCellElements(subelems.Current, rule)
            Else
                If Not rule.ToLower() = "open" Then


                End If
            End If

        End While


    End Sub


    ''' <summary>
    ''' Builds an ElementEnumerator for a given ModelReference. The ElementEnumerator includes
    ''' all elements in the model. The suceeds where ModelReference.GetGraphicElements() fails.
    ''' </summary>
    ''' <param name="modReference">a ModelReference object</param>
    ''' <returns>an ElementEnumerator containing all elements in a model</returns>
    ''' <remarks></remarks>
    Private Shared Function BuildElementEnumerator(ByVal modReference As MicroStationDGN.ModelReference) As MicroStationDGN.ElementEnumerator
        ' Starts from no types and adds each wanted type, limited to visible elements, so only the
        ' listed types are returned. Elements inside cells are not enumerated here; CheckElements
        ' reaches them by recursion.
        Dim ElementScanCriteria As MicroStationDGN.ElementScanCriteria = New MicroStationDGN.ElementScanCriteria()

        ElementScanCriteria.ExcludeAllTypes()
        ElementScanCriteria.IncludeOnlyVisible()

        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeCellHeader)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeLine)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeLineString)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeShape)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeTextNode)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeDesignFileHeader)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeCurve)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeComplexString)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeConic)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeComplexShape)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeEllipse)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeArc)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeText)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeSurface)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeSolid)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypePointString)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeCone)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeBsplineSurface)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeBsplineBoundary)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeBsplineCurve)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeDimension)

        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeSharedCellDefinition)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeSharedCell)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeMultiLine)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeTag)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeMicroStation)

        'Include raster header as an element so we can check 
        'the cached layer for topological correctness w/ design file
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeRasterHeader)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeTableEntry)
        ElementScanCriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeMeshHeader)

        Return modReference.Scan(ElementScanCriteria)

    End Function

    ''' <summary>
    ''' Get the associated (PELTELIN defined) level name for the associated level number
    ''' This call is used to make number level detection (CS10700) to pass when the
    ''' real level uses a valid level name and not a number  level
    ''' </summary>
    ''' <param name="levelNumber">Numeric value of level to get name for</param>
    ''' <param name="levelName">System (MicroStation) defined level name</param>
    ''' <returns>String value of level name</returns>
    ''' <remarks></remarks>
    Private Shared Function GetLevelnameFromNumber(ByVal levelNumber As Integer, _
                                                   ByVal levelName As String, _
                                                   ByVal levelList As List(Of Domain.ConnectLevelData)) As String


        ' Returns the name of the first standard entry with this number. For example, an element
        ' on level 12 maps to the standard name of number 12. With no match, the caller's name
        ' comes back unchanged.
        For Each lvldata As Domain.ConnectLevelData In levelList
            If lvldata.LevelNumber = levelNumber Then
                Return lvldata.LevelName
            End If
        Next
        Return levelName

    End Function

    ''' <summary>
    ''' Get the critica layer settings to determine which attributes will be used
    ''' by the calling method to check that all attributes are set to Bylevel
    ''' </summary>
    ''' <param name="levelName">Name of level currently being processed</param>
    ''' <param name="levelNumber">Numeric value of level currently being processed</param>
    ''' <param name="criticalLayers">Dictionart containing all critical layers and associated level numbers</param>
    ''' <param name="criticalLayerNumbers">List of critical layer numbers</param>
    ''' <param name="levelList">List of levels that are processed to get critical level settings</param>
    ''' <param name="byLevelColor">Boolean flag - True if critical layer requires By Level color</param>
    ''' <param name="byLevelWeight">Boolean flag - True if critical layer requires By Level weight</param>
    ''' <param name="byLevelStyle">Boolean flag - True if critical layer requires By Level style</param>
    ''' <remarks></remarks>
    Private Shared Sub GetCriticalLevelSettings(ByVal levelName As String, _
                                                ByVal levelNumber As Integer, _
                                                ByVal criticalLayers As Dictionary(Of String, Integer), _
                                                ByVal criticalLayerNumbers As List(Of Integer), _
                                                ByVal levelList As List(Of Domain.ConnectLevelData), _
                                                ByRef byLevelColor As Boolean, _
                                                ByRef byLevelWeight As Boolean, _
                                                ByRef byLevelStyle As Boolean)

        ' A level number found critical once is cached in criticalLayerNumbers for the rest of the
        ' file. The three flags are then taken from the standard entry with this number, or else
        ' with this name. A non-critical level leaves them False, so QCElement checks nothing.
        If criticalLayerNumbers.Contains(levelNumber) OrElse isLayerCritical(levelName, levelNumber, levelList) Then
            If Not criticalLayerNumbers.Contains(levelNumber) Then
                criticalLayerNumbers.Add(levelNumber)

            End If
            ' Looked up by number, then by name when isLayerCritical matched by name alone.
            Dim lvl As Domain.ConnectLevelData = getLevelDataByLevelNumber(levelNumber, levelList)
            If lvl Is Nothing Then lvl = getLevelData(levelName, levelList)
            byLevelColor = lvl.IsByLevelColor
            byLevelWeight = lvl.IsByLevelWeight
            byLevelStyle = lvl.IsByLevelLineStyle
        End If
    End Sub

    ''' <summary>
    ''' Method used to check if a given entity has proper Critical Level settings to 
    ''' report as an error
    ''' </summary>
    ''' <param name="curElem">MicroStationDGN.Element Entity being checked</param>
    ''' <param name="byLevelColor">Flag indicating if element's color is to be check</param>
    ''' <param name="byLevelWeight">Flag indicating if element's weight is to be check</param>
    ''' <param name="byLevelStyle">Flag indicating if element's linestyle is to be check</param>
    ''' <param name="entityHasError">Flag indicating if elemenst fails any critical level checks</param>
    ''' <param name="entError">clsEntityError object containing error information that will be used if the entity fails any checks.</param>
    ''' <param name="detailReport">Flag that indicates whether or not to display the detail o r sub error report</param>
    ''' <param name="isCellSubElement">Flag indicating if this entity is a cell sub-element</param>
    ''' <remarks></remarks>
    Private Shared Sub QCElement(ByVal curElem As MicroStationDGN.Element,
                                 ByVal byLevelColor As Boolean,
                                 ByVal byLevelWeight As Boolean,
                                 ByVal byLevelStyle As Boolean,
                                 ByRef entityHasError As Boolean,
                                 ByRef entError As clsEntityError,
                                 ByVal detailReport As Boolean,
                                 ByVal isCellSubElement As Boolean)
        ' Flags accumulate. entityHasError is only ever set to True here, and each failing
        ' attribute writes its own field of entError, so one element can report color, style and
        ' weight at once. These fields are filled whatever the report mode.
        If Not curElem.IsCellElement Then


            Try
                'Check to see if by level color is set.  If so check color.
                If byLevelColor = True Then

                    ' In this code a color of -1 stands for ByLevel, which is the same value
                    ' FixCorruptElements writes back.
                    If Not curElem.Color = -1 Then
                        'if not by level color assume error
                        entError.invalidColor = curElem.Color.ToString()
                        entityHasError = True
                    End If
                End If

                If byLevelStyle = True Then
                    Try
                        ' Mesh headers are exempt from the line style test.
                        If curElem.Type <> MicroStationDGN.MsdElementType.msdElementTypeMeshHeader Then
                            ' The style must be named style_bylevel, in any case. Otherwise its
                            ' name is recorded.
                            If Not curElem.LineStyle.Name.ToLower = "style_bylevel" Then
                                'if not by level style assume error
                                entError.invalidLineType = curElem.LineStyle.Name.ToString
                                entityHasError = True
                            End If
                        End If

                    Catch ex As Exception
                        ' A style that cannot be read shows a message box for this element and
                        ' leaves the element unflagged for style.
                        MessageBox.Show("Bad LineStyle")
                    End Try
                End If

                If byLevelWeight = True AndAlso Not curElem.LineWeight = Bentley.DgnPlatformNET.Weight.ByLevel Then
                    'if not by level weight assume error
                    entError.invalidWeight = curElem.LineWeight.ToString()
                    entityHasError = True
                End If

                If entityHasError And isCellSubElement Then
                    entError.isCellSubElement = True
                End If

            Catch ex As Exception
                MsgBox("Exception in QCElement code: " & ex.Message)
            End Try
        Else

            'called with a cellelement so recurse to see if subelements fail checks
            Dim celem As MicroStationDGN.CellElement = TryCast(curElem, MicroStationDGN.CellElement)
            Dim celemEnum = celem.GetSubElements()
            While (celemEnum.MoveNext())

                If celemEnum.Current.IsCellElement Then
                    QCElement(celemEnum.Current, byLevelColor, byLevelWeight, byLevelStyle, entityHasError, entError, detailReport, isCellSubElement)
                End If
            End While
        End If
    End Sub

    ''' <summary>
    ''' Checks 2D model elements for correctly set levels and critical level attributes
    ''' </summary>
    ''' <param name="ele">Element entity to be checked.</param>
    ''' <param name="levelName">Name of the element's level</param>
    ''' <param name="entError">clsEntityError object containing error information</param>
    ''' <param name="entityHasError">Flag indicating if element is an error entity</param>
    ''' <param name="inValidModelLayers">List of invalid layer entities found in model containing entity.</param>
    ''' <param name="validModelLayers">List of valid layers encountered in file/model</param>
    ''' <param name="validLevelNames">List of ALL valid level names in file</param>
    ''' <param name="validLevelNumbers">List of ALL valid levelnumbers in file</param>
    ''' <param name="criticalLayers">Distionary list of critical layers attributed to file</param>
    ''' <param name="criticalLayerNumbers">List of critical layer numbers</param>
    ''' <param name="levelList">List of Connect Level Data objects attributed to file</param>
    ''' <param name="detailReport">Flag to show detail report flag</param>
    ''' <param name="exceptionList">List of exceptions attributed to file</param>
    ''' <param name="entityHasOverride">True if entity's properties equal those listed in the exceptionList</param>
    ''' <param name="isCellSubElement">True if entity is a cell sub-element</param>
    ''' <remarks></remarks>
    Private Shared Sub Check2DModel(ByVal ele As MicroStationDGN.Element, ByVal levelName As String,
                                    ByRef entError As clsEntityError, ByRef entityHasError As Boolean,
                                    ByRef inValidModelLayers As List(Of String),
                                    ByRef validModelLayers As List(Of String),
                                    ByRef validLevelNames As List(Of String),
                                    ByRef validLevelNumbers As List(Of String),
                                    ByVal criticalLayers As Dictionary(Of String, Integer),
                                    ByVal criticalLayerNumbers As List(Of Integer),
                                    ByVal levelList As List(Of Domain.ConnectLevelData),
                                    ByVal detailReport As Boolean,
                                    ByVal exceptionList As List(Of ruleExceptions),
                                    ByRef exceptionEntry1 As ruleExceptions,
                                    ByRef entityHasOverride As Boolean,
                                    ByRef isCellSubElement As Boolean,
                                    ByRef rule As String)

        ' With rule open, in any case, the level test is skipped and only the by-level checks run.
        ' Otherwise a level is wrong when it is cached as invalid, or when it is not cached as
        ' valid (lower case), is not a standard name (exact case) and is not a standard number
        ' (the integer is converted to text for the lookup). For example, a level named Road that
        ' is not in the standard but has a standard number passes.
        If rule.ToLower() <> "open" And (inValidModelLayers.Contains(levelName.ToLower()) OrElse _
            (Not validModelLayers.Contains(levelName.ToLower) AndAlso Not validLevelNames.Contains(levelName) _
             AndAlso Not validLevelNumbers.Contains(ele.Level.Number))) Then

            ' Cached in lower case, so later elements on the same level, in any model of the file,
            ' fail at the first test.
            If Not inValidModelLayers.Contains(levelName.ToLower) Then
                inValidModelLayers.Add(levelName.ToLower)
            End If

            ' Cell sub-elements are errors here without any exception lookup. For other elements,
            ' a matching named exception turns the error into an override.
            If isCellSubElement OrElse (Not exceptionOverides(exceptionList, ele, exceptionEntry1, isCellSubElement)) Then
                If detailReport Then
                    entError.invalidlayer = levelName
                End If
                entError.isCellSubElement = True
                entityHasError = True
            Else
                entityHasOverride = True
            End If

        Else
            ' Caching the lower-case name lets later elements on this level skip the standard
            ' lookups.
            validModelLayers.Add(levelName.ToLower)

            Dim byLevelColor As Boolean = False
            Dim byLevelWeight As Boolean = False
            Dim byLevelStyle As Boolean = False
            'Check a critical files level settings for byLevel
            ' Check ELement for byLevel color, weight, and style
            GetCriticalLevelSettings(levelName, ele.Level.Number, criticalLayers, criticalLayerNumbers, levelList, byLevelColor, byLevelWeight, byLevelStyle)
            QCElement(ele, byLevelColor, byLevelWeight, byLevelStyle, entityHasError, entError, detailReport, isCellSubElement)
        End If

    End Sub


    ''' <summary>
    ''' Checks 3D model elements for correctly set levels and critical level attributes
    ''' </summary>
    ''' <param name="ele">Element entity to be checked.</param>
    ''' <param name="levelName">Name of the element's level</param>
    ''' <param name="entError">clsEntityError object containing error information</param>
    ''' <param name="entityHasError">Flag indicating if element is an error entity</param>
    ''' <param name="inValidModelLayers">List of invalid layer entities found in model containing entity.</param>
    ''' <param name="validModelLayers">List of valid layers encountered in file/model</param>
    ''' <param name="validLevelNames">List of ALL valid level names in file</param>
    ''' <param name="validLevelNumbers">List of ALL valid levelnumbers in file</param>
    ''' <param name="criticalLayers">Distionary list of critical layers attributed to file</param>
    ''' <param name="criticalLayerNumbers">List of critical layer numbers</param>
    ''' <param name="levelList">List of Connect Level Data objects attributed to file</param>
    ''' <param name="detailReport">Flag to show detail report flag</param>
    ''' <param name="exceptionList">List of exceptions attributed to file</param>
    ''' <param name="entityHasOverride">True if entity's properties equal those listed in the exceptionList</param>
    ''' <param name="isCellSubElement">True if entity is a cell sub-element</param>
    ''' <remarks></remarks>
    Private Shared Sub Check3DModel(ByVal ele As MicroStationDGN.Element, ByVal levelName As String,
                                    ByRef entError As clsEntityError, ByRef entityHasError As Boolean,
                                    ByRef inValidModelLayers As List(Of String),
                                    ByRef validModelLayers As List(Of String),
                                    ByRef validLevelNames As List(Of String),
                                    ByRef validLevelNumbers As List(Of String),
                                    ByVal criticalLayers As Dictionary(Of String, Integer),
                                    ByVal criticalLayerNumbers As List(Of Integer),
                                    ByVal levelList As List(Of Domain.ConnectLevelData),
                                    ByVal detailReport As Boolean,
                                    ByVal exceptionList As List(Of ruleExceptions),
                                    ByRef exceptionEntry1 As ruleExceptions,
                                    ByRef entityHasOverride As Boolean,
                                    ByVal isCellSubElement As Boolean,
                                    ByVal rule As String)

        ' In 3D models the level name itself must mark a 2D-link layer: a suffix of _pm, _px, _em
        ' or _ex, or a prefix of clipdrawingbound_dp, all compared in lower case. For example,
        ' Curb_PM qualifies and Curb does not.
        Dim isValid2DLayer As Boolean = False

        If (levelName.ToLower().EndsWith("_pm") OrElse levelName.ToLower().EndsWith("_px") OrElse _
          levelName.ToLower.EndsWith("_em") OrElse levelName.ToLower.EndsWith("_ex")) OrElse _
          levelName.ToLower().StartsWith("clipdrawingbound_dp") Then
            isValid2DLayer = True
        End If

        If isValid2DLayer = False Then
            'check to see if level name is a number that maps to a 2D link layer
            Dim newlevelName As String = GetLevelnameFromNumber(ele.Level.Number, ele.Level.Name, levelList)

            If (newlevelName.ToLower().EndsWith("_pm") OrElse newlevelName.ToLower().EndsWith("_px") OrElse _
                newlevelName.ToLower.EndsWith("_em") OrElse newlevelName.ToLower().EndsWith("_ex")) OrElse _
                newlevelName.ToLower().StartsWith("clipdrawingbound_dp") Then
                isValid2DLayer = True
                levelName = newlevelName
            End If
        End If
        ' Failing the naming rule is an error even with rule open, and no exception is consulted
        ' here. The level is recorded whatever the report mode, together with the feature name and
        ' definition read through a property handler.
        If Not levelName.ToLower.EndsWith("_pm") And Not levelName.ToLower.EndsWith("_px") _
            And Not levelName.ToLower.EndsWith("_em") And Not levelName.ToLower.EndsWith("_ex") _
            And Not levelName.ToLower().StartsWith("clipdrawingbound_dp") Then
            entityHasError = True
            entError.invalidlayer = levelName
            Try


                Dim pHandler As MicroStationDGN.PropertyHandler
                pHandler = m_App.CreatePropertyHandler(ele)
                ' SelectByAccessString returns False when the element has no such property, which
                ' gives the placeholder text. Any exception also leaves both placeholders.
                If pHandler.SelectByAccessString("FeatureName") Then
                    entError.featureName = pHandler.GetValue().ToString()
                Else
                    entError.featureName = "No feature name"
                End If

                If pHandler.SelectByAccessString("FeatureDefinition") Then
                    entError.featureDefinition = pHandler.GetValue().ToString().Replace(">~Lin", "")
                Else
                    entError.featureDefinition = "No feature definition"
                End If

            Catch ex As Exception
                entError.featureName = "No feature name"
                entError.featureDefinition = "No feature definition"

            End Try

        Else
            ' Names that pass the naming rule still go through the same cache and standard-name
            ' tests as in 2D models, except that level numbers are not accepted here.
            If inValidModelLayers.Contains(levelName.ToLower()) OrElse (Not validModelLayers.Contains(levelName.ToLower) AndAlso Not validLevelNames.Contains(levelName)) Then

                If Not inValidModelLayers.Contains(levelName.ToLower) Then
                    inValidModelLayers.Add(levelName.ToLower)
                End If

                If Not exceptionOverides(exceptionList, ele, exceptionEntry1, isCellSubElement) Then
                    If detailReport Then
                        entError.invalidlayer = levelName
                    End If

                    entityHasError = True
                Else
                    entityHasOverride = True
                End If

            Else
                validModelLayers.Add(levelName.ToLower)

                Dim byLevelColor As Boolean = False
                Dim byLevelWeight As Boolean = False
                Dim byLevelStyle As Boolean = False
                'Check a critical files level settings for byLevel
                GetCriticalLevelSettings(levelName, ele.Level.Number, criticalLayers, criticalLayerNumbers, levelList, byLevelColor, byLevelWeight, byLevelStyle)
                ' Check ELement for byLevel color, weight, and style
                QCElement(ele, byLevelColor, byLevelWeight, byLevelStyle, entityHasError, entError, detailReport, isCellSubElement)
            End If

        End If

    End Sub


    ''' <summary>
    ''' Repairs unreadable element properties in place and rewrites the element, so a scan can
    ''' change the file it scans. Cell headers, shared cells and shared cell definitions are left
    ''' alone. A null level is replaced with the Default level of the element's own design file.
    ''' </summary>
    Private Shared Sub FixCorruptElements(ByRef ele As MicroStationDGN.Element,
                                          ByRef lvl As MicroStationDGN.Level,
                                          ByVal modRef As MicroStationDGN.ModelReference)

        Try
            'Don't fix cells themselves

            If Not ele.Type = MicroStationDGN.MsdElementType.msdElementTypeCellHeader AndAlso Not ele.Type = MicroStationDGN.MsdElementType.msdElementTypeSharedCellDefinition AndAlso Not ele.Type = MicroStationDGN.MsdElementType.msdElementTypeSharedCell Then

                'element level is missing, need to force default level

                Try

                    lvl = ele.Level

                    If lvl Is Nothing Then

                        ' Find looks up the level named Default in the element's own design file.
                        ' The element is rewritten at once, which changes the file being scanned.
                        lvl = modRef.DesignFile.Levels.Find("Default")

                        ele.Level = lvl

                        ele.Rewrite()

                    End If

                Catch ex As System.Exception

                    'corrupted level, this is a work-around
                    'It corrects the issue, but the results are invalid -
                    'they are only checking an element with a corrected
                    'level that didn't exist previously
                    'there really should be a flag/group/mechanism for users to
                    'know an error was detected - the level was corrected, thus hiding the glitch!

                    lvl = modRef.DesignFile.Levels.Find("Default")

                    ele.Level = lvl

                    ele.Rewrite()

                End Try

                Try

                    ' Reading each property is the test. A read that throws resets that property
                    ' to ByLevel and rewrites the element: -1 for color, Weight.ByLevel for weight
                    ' and the ByLevel style for line style.
                    Dim color As Integer = ele.Color

                Catch ex As Exception

                    ' -1 here and Weight.ByLevel below are the values QCElement accepts as
                    ' ByLevel, so a repaired element passes those two tests.
                    ele.Color = -1

                    ele.Rewrite()

                End Try

                Try

                    Dim lw As Integer = ele.LineWeight

                Catch ex As Exception

                    ele.LineWeight = Bentley.DgnPlatformNET.Weight.ByLevel

                    ele.Rewrite()

                End Try

                Try

                    Dim lrtyp As MicroStationDGN.LineStyle = ele.LineStyle

                Catch ex As Exception

                    ele.LineStyle = m_App.ByLevelLineStyle()

                    ele.Rewrite()

                End Try
            End If

        Catch ex As System.Exception

            ' Any failure, including a failed rewrite, returns lvl as Nothing, so CheckElements
            ' keeps the level name it read from the element.
            lvl = Nothing

        End Try

    End Sub
    ''' <summary>
    ''' GEt the level data for a given level name
    ''' </summary>
    ''' <param name="levelName">Name of level concerned</param>
    ''' <param name="levelList">List of level data used in current file</param>
    ''' <returns>LevelData object associated with levelName.  Returns nothing if not found.</returns>
    ''' <remarks></remarks>
    Private Shared Function getLevelData(ByVal levelName As String, ByRef levelList As List(Of Domain.ConnectLevelData)) As Domain.LevelData
        ' Matches names without regard to case, and the first match wins.
        For Each lvl As Domain.LevelData In levelList
            If lvl.LevelName.ToLower() = levelName.ToLower() Then
                Return lvl
            End If
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Overload - GEt the level data for a given level name
    ''' </summary>
    ''' <param name="levelNumber">Number of level concerned</param>
    ''' <param name="levelList">List of level data used in current file</param>
    ''' <returns>LevelData object associated with levelNumber.  Returns nothing if not found.</returns>
    ''' <remarks></remarks>
    Private Shared Function getLevelDataByLevelNumber(ByVal levelNumber As Integer, ByRef levelList As List(Of Domain.ConnectLevelData)) As Domain.ConnectLevelData

        ' Returns the first entry whose stored number equals levelNumber. The language converts
        ' between the text and the integer for the comparison.
        For Each lvl As Domain.ConnectLevelData In levelList
            If lvl.LevelNumber.ToLower() = levelNumber Then
                Return lvl
            End If
        Next
        Return Nothing

    End Function


    ''' <summary>
    ''' Determine whether or not a layer is a CRitcial Layer
    ''' </summary>
    ''' <param name="levelName">LevelName concerned</param>
    ''' <param name="levelNumber">Level levelNumber</param>
    ''' <param name="levelList">List of level data used in current file</param>
    ''' <returns>True if level is a critical layer. Returns nothing if not found.</returns>
    ''' <remarks>Levels are found by either level name or level number</remarks>
    Private Shared Function isLayerCritical(ByVal levelName As String, ByVal levelNumber As Integer,
                                            ByRef levelList As List(Of Domain.ConnectLevelData)) As Boolean
        ' The first entry matching by number or by name (without regard to case) decides the
        ' result, and no match gives False. For example, with entry A (number 5, no ByLevel flags)
        ' listed before entry B (name x, ByLevel color), an element on level x numbered 5 meets A
        ' first and is not critical.
        Dim isCritical As Boolean = False
        For Each lvl As Domain.ConnectLevelData In levelList
            If lvl.LevelNumber = levelNumber _
                OrElse lvl.LevelName.ToLower() = levelName.ToLower() Then

                If lvl.IsByLevelColor OrElse lvl.IsByLevelLineStyle OrElse lvl.IsByLevelWeight Then
                    isCritical = True
                    Exit For
                Else
                    isCritical = False
                    Exit For
                End If
            End If
        Next
        Return isCritical
    End Function


    ''' <summary>
    ''' Scan the active DGN file and find both model level & elements in the design that are not on the base layer names
    ''' </summary>
    ''' <param name="filename">Name of the file to be scanned</param>
    ''' <param name="fileEntityErrors">Dictionary containing error information by entity id</param>
    ''' <param name="detailReport">Boolean flag indicating if report is individual files/entity level errors or an overall summary report</param>
    ''' <param name="interactive">Boolean flag indicating if file is scanned 1 at a time from QC Check or QC Quick grom within microstation or QcInspector</param>
    ''' <param name="showStatus">Flag to determine whether to display the status bar/localized processing</param>
    ''' <param name="strlist">String list that keeps track of scanned files</param>
    ''' <remarks>This method scans the levels of files only - tags and headers are left to the Engineers and CADD Managers to set</remarks>
    Public Shared Function ScanTranslationFile(ByVal filename As String, _
                                               ByRef fileEntityErrors As Dictionary(Of String, clsEntityErrorList), _
                                               ByVal detailReport As Boolean, _
                                               ByVal interactive As Boolean, _
                                               ByVal showStatus As Boolean, _
                                               ByRef strlist As List(Of String)) As clsFileError

        Dim dgnFile As MicroStationDGN.DesignFile

        Dim modelerrors As Integer = 0
        Dim modelentities As Integer = 0
        Dim invalidModelLayers As Boolean = False

        Dim lastmodified As String = ""
        Dim lastSavedBy As String = ""
        Dim entErrorList As New clsEntityErrorList

        Try
            Dim fileinfo As New FileInfo(filename)
            If fileinfo.Exists Then
                lastmodified = fileinfo.LastWriteTime.ToShortDateString() + " " + fileinfo.LastWriteTime.ToLongTimeString
            End If
        Catch ex As Exception
        End Try

        modelerrors = 0
        modelentities = 0
        Dim mask As String = StripFilename(filename)
        Dim ruleFound As Boolean = False
        Dim fi As New FileInfo(filename)
        Dim maskname As String = fi.Name
        ' The rule is looked up from the mask of the name with its extension, as in ScanFile.
        mask = Files.GetFileMask(maskname)
        Dim rule As String = Files.GetRuleName(mask)

        ' Same choice as in ScanFile: the active file is reused for interactive runs or a matching
        ' path, and any other path is opened for program access.
        If Not filename.ToLower() = m_App.ActiveDesignFile.FullName.ToLower() AndAlso Not interactive Then
            dgnFile = m_App.OpenDesignFileForProgram(filename, True)

        Else

            dgnFile = m_App.ActiveDesignFile

        End If

        Try
            lastSavedBy = dgnFile.LastSavedBy
        Catch
            lastSavedBy = "(unknown)"
        End Try


        ' A Nothing rule equals String.Empty in Visual Basic, so either one skips the scan.
        ' ruleFound is never set to True, so an empty rule leads to the invalid-filename record.
        If Not rule = String.Empty Then

            Dim namedExceptions As New Dictionary(Of String, exceptionEntry)
            Try


                modelerrors = 0
                modelentities = 0

                ' Each non-attachment model is scanned for elements on inactive levels, and a
                ' cancel skips the remaining models.
                For Each model As MicroStationDGN.ModelReference In dgnFile.Models

                    If Not scanningCanceled Then

                        If model.IsAttachment = False Then

                            scanTranslationModel(model, mask, detailReport, modelerrors, modelentities, _
                                                 entErrorList, rule, interactive, showStatus, strlist)

                        End If
                    End If
                Next


            Catch ex As System.Exception
                Debug.Print("Error in uStnQCInspector.ScanFile routine")
            End Try
            Dim fileerror As New clsFileError
            If Files.IsCriticalFile(mask) Then
                fileerror.isCriticalFile = True
            Else
                fileerror.isCriticalFile = False
            End If

            fileerror.numEntities = modelentities
            fileerror.numErrors = modelerrors
            fileerror.lastSavedBy = lastSavedBy
            fileerror.lastModifiedDate = lastmodified
            fileerror.ruleFilename = rule
            fileerror.fileExceptions = namedExceptions

            ' The same percentage formula as ScanFile. Errors are counted only for elements that
            ' were also counted, so entities cannot be zero when errors are positive.
            If modelerrors > 0 And Not modelerrors = modelentities Then
                Dim cs As Double = (1 - (Int(modelerrors / modelentities * 10000) / 10000)) * 100
                Dim percent As Integer = CInt(Int(cs))

                If percent = 100 Then
                    fileerror.percent = 99
                Else
                    fileerror.percent = percent
                End If
                fileerror.inValidLayersPresent = invalidModelLayers
            ElseIf modelerrors > 0 And modelerrors = modelentities Then
                fileerror.percent = 0
            Else

                fileerror.percent = 100
            End If

            If modelerrors > 0 Then

                ' Per-element entries exist only in detail runs. Summary runs add an empty list.
                fileEntityErrors.Add(filename, entErrorList)

            End If
            Return fileerror
        ElseIf Not ruleFound Then
            Dim fileerror As New clsFileError
            fileerror.inValidFilename = True
            fileerror.percent = 0
            fileerror.numEntities = -1
            fileerror.numErrors = -1
            fileerror.ruleFilename = "None"
            fileerror.lastModifiedDate = lastmodified
            fileerror.lastSavedBy = lastSavedBy
            Return fileerror
        Else

            Return Nothing

        End If


    End Function
    ''' <summary>
    ''' Scan models for level violations - designed for CONNECT translation files
    ''' </summary>
    ''' <param name="modref">modelrefence to be processed in this method</param>
    ''' <param name="basefilename">file name</param>
    ''' <param name="detailReport">Flag to show detail report</param>
    ''' <param name="errorcount"># of errors found in file</param>
    ''' <param name="entityCount">Number of elements scanned in file</param>
    ''' <param name="entErrorList">Error list</param>
    ''' <param name="rule">Rulename for file type</param>
    ''' <param name="interactive">Boolean flag indicating if scanning interactively within MicroStation or DGN Inspector</param>
    ''' <param name="showStatus">Flag to determine whether to display the status bar/localized processing</param>
    ''' <param name="strList">List of files encountered</param>
    ''' <remarks></remarks>
    Private Shared Sub scanTranslationModel(ByVal modref As MicroStationDGN.ModelReference, _
                                            ByVal basefilename As String, _
                                            ByVal detailReport As Boolean, _
                                            ByRef errorcount As Integer, _
                                            ByRef entitycount As Integer, _
                                            ByRef entErrorList As clsEntityErrorList, _
                                            ByRef rule As String, _
                                            ByRef interactive As Boolean, _
                                            ByVal showStatus As Boolean, _
                                            ByRef strlist As List(Of String))

        Dim elemEnum As Bentley.Interop.MicroStationDGN.ElementEnumerator
        Dim elemScancriteria As MicroStationDGN.ElementScanCriteria = New MicroStationDGN.ElementScanCriteria()
        Try

            ' The same type list as BuildElementEnumerator, built inline here.
            elemScancriteria.ExcludeAllTypes()
            elemScancriteria.IncludeOnlyVisible()

            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeCellHeader)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeLine)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeLineString)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeShape)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeTextNode)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeDesignFileHeader)

            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeCurve)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeComplexString)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeConic)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeComplexShape)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeEllipse)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeArc)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeText)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeSurface)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeSolid)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypePointString)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeCone)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeBsplineSurface)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeBsplineBoundary)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeBsplineCurve)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeDimension)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeTag)

            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeSharedCellDefinition)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeSharedCell)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeMultiLine)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeMicroStation)

            'Include raster header as an element so we can check 
            'the cached layer end topological correctness w/ design file
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeRasterHeader)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeTableEntry)
            elemScancriteria.IncludeType(MicroStationDGN.MsdElementType.msdElementTypeMeshHeader)

            Dim index As Integer = 0
            elemEnum = modref.Scan(elemScancriteria)
            Dim screenWidget As New frmLayerLoading

            screenWidget.Label1.Text = "Scanning Model: " & modref.Name
            screenWidget.Refresh()
            If interactive Or showStatus Then
                screenWidget.Show()
                System.Windows.Forms.Application.DoEvents()
            End If

            ' Stops at the end of the model or when the widget's cancel flag is set. A cancel then
            ' marks the whole run as canceled.
            While elemEnum.MoveNext AndAlso Not screenWidget.mycancel
                Dim lvl As MicroStationDGN.Level
                Dim ele As MicroStationDGN.Element
                Try
                    ' Cells, shared cells and shared cell definitions get no level and are counted
                    ' without being checked. For other elements, the level is looked up by number
                    ' in the model's level table.
                    If elemEnum.Current.Type <> MicroStationDGN.MsdElementType.msdElementTypeCellHeader AndAlso elemEnum.Current.Type <> MicroStationDGN.MsdElementType.msdElementTypeSharedCellDefinition AndAlso elemEnum.Current.Type <> MicroStationDGN.MsdElementType.msdElementTypeSharedCell Then

                        lvl = modref.Levels.FindByNumber(elemEnum.Current.Level.Number)

                    Else

                        lvl = Nothing
                    End If
                Catch ex As Exception
                    ' When the level cannot be read, the element is moved to the Default level of
                    ' the active design file and rewritten. If that also fails, a message is shown
                    ' and the element is left unchecked.
                    Try
                        lvl = m_App.ActiveDesignFile.Levels.Find("Default")
                        elemEnum.Current.Level = lvl
                        elemEnum.Current.Rewrite()
                    Catch exc As Exception
                        lvl = Nothing
                        MsgBox("Corrupt element level definition found")
                    End Try
                End Try
                index += 1

                ele = elemEnum.Current
                ' Counted even when lvl is Nothing.
                entitycount = entitycount + 1
                'element level exists, process element
                Try

                    If Not lvl Is Nothing Then

                        Dim wrong As Boolean = False

                        Dim err As New clsEntityError
                        ' An element is wrong when the standards entry for its level name is
                        ' marked Inactive. Any exception in this check shows a message, and the
                        ' element is not counted as an error.
                        Dim ld As Domain.LevelData = PELTELIN.CADD.Standards.Levels.GetLevel(lvl.Name)
                        If ld.Inactive Then
                            wrong = True
                        End If

                        If wrong Then

                            If detailReport Then
                                err.objType = ele.Type.ToString()
                            End If

                            If detailReport Then
                                err.invalidlayer = lvl.Name
                            End If


                            If detailReport Then
                                err.model = modref.Name
                            End If

                            If detailReport Then
                                entErrorList.entErrors.Add(ele.ID, err)
                            End If

                            errorcount = errorcount + 1

                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Exception thrown in KeyinCommands.scanTranslationModel")
                End Try

            End While
            If screenWidget.mycancel Then
                scanningCanceled = True
            End If
            ' The widget is disposed only when it was shown.
            If interactive Or showStatus Then
                screenWidget.Close()
                screenWidget.Dispose()
            End If

        Catch e As NullReferenceException
            Debug.Print("Exception thrown in KeyinCommands.scanTranslationModel" & vbCrLf & e.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Record the information need to generate an Exception report.
    ''' </summary>
    ''' <param name="fileExceptions"></param>
    ''' <param name="elementException"></param>
    ''' <remarks></remarks>
    Private Shared Sub recordException(ByRef fileExceptions As Dictionary(Of String, exceptionEntry), ByVal elementException As ruleExceptions)

        ' Counts occurrences per exception name. The first occurrence creates an entry with the
        ' rule's description and a count of 1; each later one adds 1 and refreshes the text count.
        ' For example, three matches of one name leave numentries 3 and numentriesString 3.
        If fileExceptions.ContainsKey(elementException.name) Then

            Dim entry As exceptionEntry = Nothing

            fileExceptions.TryGetValue(elementException.name, entry)

            entry.numentries = entry.numentries + 1
            entry.numentriesString = entry.numentries.ToString()

            fileExceptions(elementException.name) = entry

        Else
            Dim entry As exceptionEntry = Nothing
            entry.description = elementException.description
            entry.numentries = 1
            entry.numentriesString = entry.numentries.ToString()
            fileExceptions.Add(elementException.name, entry)

        End If
    End Sub

    ''' <summary>
    ''' Returns True and hands back the matching entry when a top-level element's level (in any
    ''' case) and its color, weight and line style text equal an exception's fields. Only the first
    ''' maxExceptions entries are tried, entries without a level are passed over, and cell
    ''' sub-elements always give False. An exception while reading the element gives False. For
    ''' example, a row with level Road, color 3, weight 2 and style 0 matches an element on ROAD
    ''' with those values.
    ''' </summary>
    Private Shared Function exceptionOverides(ByVal exceptionList As List(Of ruleExceptions), _
                                              ByVal ele As MicroStationDGN.Element, _
                                              ByRef exceptionEntry As ruleExceptions, _
                                              ByVal isCellSubElement As Boolean) As Boolean

        Dim counter As Integer = 0
        Try
            If Not isCellSubElement Then

                For Each exce As ruleExceptions In exceptionList
                    counter = counter + 1
                    If counter <= maxExceptions Then
                        If Not exce.level Is Nothing Then

                            If exce.level.ToLower = ele.Level.Name.ToLower AndAlso _
                        exce.color = ele.Color.ToString AndAlso _
                        exce.weight = ele.LineWeight.ToString AndAlso _
                        exce.linestyle = ele.LineStyle.Name.ToString Then
                                exceptionEntry = exce
                                Return True
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Reduces a path to a name pattern. The folder and extension are removed, a leading b plus
    ''' digits becomes B#, and trailing digits become *. Names starting with cs, mm or rw followed
    ''' by a digit keep their first two letters when seven digits follow and their first three
    ''' characters otherwise, each followed by *. Examples: cs1234567a gives cs*, cs12ab gives cs1*,
    ''' b12road7 gives B#road*, and an all-digit name such as 12345 gives *. Any exception returns
    ''' an empty string.
    ''' </summary>
    Private Shared Function StripFilename(ByVal filename As String) As String

        Try


            Dim fi As New FileInfo(filename)
            filename = fi.FullName.Replace(fi.Extension, "")
            Dim parts As String() = filename.Split(New Char() {"\"c})
            filename = parts(parts.Count - 1)


            Dim fn As String = System.Text.RegularExpressions.Regex.Replace(filename, "^b\d+", "B#", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not IsNumeric(fn) Then
                If fn.ToLower Like "cs#*" Or fn.ToLower Like "mm#*" Or fn.ToLower Like "rw#*" Then
                    If fn.ToLower Like "cs#######*" Or fn.ToLower Like "mm#######*" Or fn.ToLower Like "rw#######*" Then
                        'legacy file detected
                        fn = fn.Substring(0, 2) & "*"
                    Else
                        'Translation file detected
                        fn = fn.Substring(0, 3) & "*"
                    End If

                Else
                    fn = System.Text.RegularExpressions.Regex.Replace(fn, "\d+\z", "*")
                End If
            End If
            fn = System.Text.RegularExpressions.Regex.Replace(fn, "\d+\z", "*")
            Return fn
        Catch ex As Exception
            Return ""
        End Try

    End Function


    ''' <summary>
    ''' Scan rule data files for any named exceptions
    ''' </summary>
    ''' <param name="rule">File code designated to file that is scanned</param>
    ''' <param name="filepath">Path to check for eng_data folder</param>
    ''' <param name="exceptionList">List of named exceptions</param>
    ''' <remarks></remarks>
    Public Shared Sub loadExceptions(ByVal rule As String, ByVal filepath As String, ByRef exceptionList As List(Of ruleExceptions))

        ' The exception file is looked up beside the design file, in its eng_data folder, under
        ' the name <rule>_exception.csv. When the folder or the file is missing, exceptionList is
        ' left unchanged.
        Dim fileinfo As New FileInfo(filepath)
        Dim foldername As String = fileinfo.DirectoryName
        Dim ruledir As New DirectoryInfo(foldername + "\eng_data")
        If ruledir.Exists Then

            Dim fname As String = ruledir.FullName + "\" + rule + "_exception.csv"
            Try
                fileinfo = New FileInfo(fname)
                If fileinfo IsNot Nothing AndAlso fileinfo.Exists Then


                    Dim vals() As String

                    Dim line As String
                    Dim exceptionEntry As New ruleExceptions
                    Dim reader As New System.IO.StreamReader(fileinfo.FullName)
                    ' A post-tested loop, so the first line is always read. An empty file gives
                    ' Nothing, which Visual Basic treats as equal to an empty string, so that line
                    ' is skipped.
                    Do


                        line = reader.ReadLine
                        If Not line = "" Then

                            ' Each line is split on commas with no quoting, into name,
                            ' description, level, color, weight and line style. Extra fields are
                            ' ignored, and a comma inside a field moves every later field along by
                            ' one.
                            vals = line.Split(New Char() {","})
                            If vals.Length >= 6 AndAlso Not vals(0) = "" _
                                AndAlso Not vals(1) = "" AndAlso Not vals(2) = "" _
                                AndAlso Not vals(3) = "" AndAlso Not vals(4) = "" AndAlso Not vals(5) = "" Then

                                exceptionEntry = New ruleExceptions

                                Try
                                    exceptionEntry.name = vals(0)
                                    exceptionEntry.description = vals(1)
                                    exceptionEntry.level = vals(2)
                                    exceptionEntry.color = vals(3)
                                    exceptionEntry.weight = vals(4)
                                    exceptionEntry.linestyle = vals(5)
                                    ' Entries are added while the list holds maxExceptions or
                                    ' fewer. The next valid line posts a status message and ends
                                    ' the reading.
                                    If exceptionList.Count <= maxExceptions Then

                                        exceptionList.Add(exceptionEntry)
                                    Else
                                        m_App.MessageCenter.StatusMessage = "Exception file contains more than maximum allowed exceptions (" & maxExceptions & "): Only first (" & maxExceptions & ") will be processed"
                                        Exit Do
                                    End If
                                Catch ex As Exception
                                End Try
                            Else
                                m_App.MessageCenter.StatusMessage = "Bad Formatted Exception string encountered: " + line
                            End If

                        End If
                    Loop Until reader.Peek = -1

                    reader.Close()
                End If
            Catch ex As Exception
                ' A failure while opening or reading the file, such as a lock held by another
                ' program, shows a warning and keeps the entries read so far.
                MsgBox("Error trying to open Exception file, most likely cause is Exception file is open in a different application.  " + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Writes results for a set of scanned files. With detailedReport it first writes an HTML file
    ''' at filename plus .html (report.txt becomes report.txt.html), listing each file with its
    ''' named exceptions and element errors. In every case it then writes the structured report at
    ''' filename through QCReportFile. Each output that exists afterwards is opened with its default
    ''' program. An empty filename writes nothing.
    ''' </summary>
    Public Shared Sub BuildReport(ByVal filename As String, _
                                  ByVal QCResults As Dictionary(Of String, clsFileError), _
                                  ByVal entityErrors As Dictionary(Of String, clsEntityErrorList), _
                                  ByVal detailedReport As Boolean)

        ' The current Windows account name is printed as the person who ran the report, in both
        ' outputs.
        Dim windowsIdentity As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent()
        If Not filename = "" Then

            If detailedReport Then

                Dim htmlName As String = filename + ".html"
                Dim [of] As New System.IO.StreamWriter(htmlName)
                [of].WriteLine("<html>")
                [of].WriteLine("<head><title>QC Inspector Report</title></head>")
                [of].WriteLine("<body>")
                [of].WriteLine("PELTELIN QCInspector Report" & "     (v 2019.1.0.0)   QC Year: " + QCYear)
                [of].WriteLine("<br><br>")
                [of].WriteLine("Report Date: " + DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToShortTimeString() + "<br>")
                [of].WriteLine("Report Run By: " + windowsIdentity.Name)
                [of].WriteLine("<br>")

                ' One table per result, in the dictionary's enumeration order.
                For Each qcres As KeyValuePair(Of String, clsFileError) In QCResults
                    [of].WriteLine("<table border=" & Chr(34) & "1" & Chr(34) & " width=" & Chr(34) & "100%" & Chr(34) & ">")
                    [of].WriteLine("<tr>")
                    [of].WriteLine("<td bgcolor=" & Chr(34) & "#C0C0C0" & Chr(34) & " width=" & Chr(34) & "40%" & Chr(34) & ">Filename:" & "</td>")
                    [of].WriteLine("<td bgcolor=" & Chr(34) & "#C0C0C0" & Chr(34) & " width=" & Chr(34) & "25%" & Chr(34) & ">Compliance:" & "</td>")
                    [of].WriteLine("<td bgcolor=" & Chr(34) & "#C0C0C0" & Chr(34) & " width=" & Chr(34) & "8%" & Chr(34) & ">Rule:" & "</td>")
                    [of].WriteLine("<td bgcolor=" & Chr(34) & "#C0C0C0" & Chr(34) & " width=" & Chr(34) & "12%" & Chr(34) & ">Last Modified By:" & "</td>")
                    [of].WriteLine("<td bgcolor=" & Chr(34) & "#C0C0C0" & Chr(34) & " width=" & Chr(34) & "15%" & Chr(34) & ">Last Modified Date:" & "</td>")
                    [of].WriteLine("</tr>")

                    [of].WriteLine("<tr>")
                    [of].WriteLine("<td>" + qcres.Key + "</td>")
                    ' The compliance cell: 100% is green. Open failures (found by corrupted in
                    ' lastSavedBy), invalid filenames and invalid rules show 0% in red. Otherwise
                    ' critical files are green from 95% and non-critical files from 80%, so a
                    ' non-critical file at 82% is green and a critical file at 82% is red.
                    If qcres.Value.percent = 100 Then
                        Dim entity As String = ""
                        If qcres.Value.isCriticalFile Then
                            entity = "Critical File"
                        Else
                            entity = "Non-Critical File"
                        End If
                        If qcres.Value.numEntities = 0 Then
                            [of].WriteLine("<td>" + "<font color=" & Chr(34) & "#008000" & Chr(34) & ">100% </font>" + entity + " ( ** No Graphical Elements Found ** " + qcres.Value.numErrors.ToString() & " errors out of " & qcres.Value.numEntities.ToString() & " entities checked)")
                        Else
                            [of].WriteLine("<td>" + "<font color=" & Chr(34) & "#008000" & Chr(34) & ">100% </font>" + entity + " (" + qcres.Value.numErrors.ToString() + " errors out of " + qcres.Value.numEntities.ToString() + " elements checked)")
                        End If
                    Else
                        If qcres.Value.lastSavedBy.ToLower.Contains("corrupted") Then
                            [of].WriteLine("<td>" + "<font color=" & Chr(34) & "#FF0000" & Chr(34) & ">0% </font>" + " (Unable to open file)")
                        Else
                            If qcres.Value.inValidFilename = True Then
                                [of].WriteLine("<td>" + "<font color=" & Chr(34) & "#FF0000" & Chr(34) & ">0% </font>" + " (Invalid Filename)")
                            Else

                                If qcres.Value.ruleFilename.ToLower.Contains("invalid") Then
                                    [of].WriteLine("<td>" + "<font color=" & Chr(34) & "#FF0000" & Chr(34) & ">0% </font>" + " (Invalid Rule)")
                                Else
                                    If qcres.Value.isCriticalFile Then
                                        If qcres.Value.percent >= 95 Then
                                            [of].WriteLine("<td>" + "<font color=" & Chr(34) + "#008000" & Chr(34) & ">" + qcres.Value.percent.ToString() + "% </font>" + _
                           " Critical File (" + qcres.Value.numErrors.ToString() + _
                           " errors(s) out of " + qcres.Value.numEntities.ToString() + " elements checked)")
                                        Else
                                            [of].WriteLine("<td>" + "<font color=" & Chr(34) + "#FF0000" & Chr(34) & ">" + qcres.Value.percent.ToString() + "% </font>" + _
                                       " Critical File (" + qcres.Value.numErrors.ToString() + _
                                       " errors(s) out of " + qcres.Value.numEntities.ToString() + " elements checked)")

                                        End If
                                    Else
                                        If qcres.Value.percent >= 80 Then
                                            [of].WriteLine("<td>" + "<font color=" & Chr(34) + "#008000" & Chr(34) & ">" + qcres.Value.percent.ToString() + "% </font>" + _
                                " Non-Critical File (" + qcres.Value.numErrors.ToString() + _
                                " errors(s) out of " + qcres.Value.numEntities.ToString() + " elements checked)")
                                        Else
                                            [of].WriteLine("<td>" + "<font color=" & Chr(34) & "#FF0000" & Chr(34) & ">" + qcres.Value.percent.ToString() + "% </font>" + _
                                       " Non-Critical File (" + qcres.Value.numErrors.ToString() + _
                                       " errors(s) out of " + qcres.Value.numEntities.ToString() + " elements checked)")
                                        End If

                                    End If
                                End If
                            End If

                        End If

                    End If
                    If Not qcres.Value.ruleFilename.ToLower.Contains("invalid") Then
                        [of].WriteLine("<td>" + qcres.Value.ruleFilename + "</td>")
                    Else
                        ' Example: Invalid Rule: X1 encountered becomes x1 (Invalid Rule). The
                        ' text is lower-cased along the way.
                        Dim rule As String = qcres.Value.ruleFilename.ToLower.Replace("invalid rule: ", "").ToLower.Replace(" encountered", "") + " (Invalid Rule)"
                        [of].WriteLine("<td>" + rule + "</td>")
                    End If
                    [of].WriteLine("<td>" + qcres.Value.lastSavedBy + "</td>")
                    [of].WriteLine("<td>" + qcres.Value.lastModifiedDate + "</td>")
                    [of].WriteLine("</tr>")

                    ' The exceptions table appears only for files whose scan matched at least one
                    ' named exception. Each row gives the name, the count and the description kept
                    ' by recordException.
                    If Not qcres.Value.fileExceptions Is Nothing AndAlso qcres.Value.fileExceptions.Count > 0 Then

                        [of].WriteLine("<tr>")
                        [of].WriteLine("<td colspan= " & Chr(34) & "5" & Chr(34) & " bgcolor=" & Chr(34) & "#e6e434" & Chr(34) & ">" & "*****" & "Exceptions</td>")
                        [of].WriteLine("</tr>")

                        [of].WriteLine("<tr>")
                        [of].WriteLine("<td colspan= " & Chr(34) & "1" & Chr(34) & " bgcolor=" & Chr(34) & "#e6e434" & Chr(34) & ">" & "Exception Name" & "</td>")
                        [of].WriteLine("<td colspan= " & Chr(34) & "1" & Chr(34) & " bgcolor=" & Chr(34) & "#e6e434" & Chr(34) & ">" & "Occurences" & "</td>")
                        [of].WriteLine("<td colspan= " & Chr(34) & "3" & Chr(34) & " bgcolor=" & Chr(34) & "#e6e434" & Chr(34) + ">" & "Exception Description" & "</td>")
                        [of].WriteLine("</tr>")

                        For Each xentry As KeyValuePair(Of String, exceptionEntry) In qcres.Value.fileExceptions

                            [of].WriteLine("<tr>")
                            [of].WriteLine("<td colspan= " & Chr(34) & "1" & Chr(34) & ">" & xentry.Key + "</td>")
                            [of].WriteLine("<td colspan= " & Chr(34) & "1" & Chr(34) & ">" & xentry.Value.numentries & "</td>")
                            [of].WriteLine("<td colspan= " & Chr(34) & "3" & Chr(34) & ">" & xentry.Value.description & "</td>")
                            [of].WriteLine("</tr>")

                        Next

                    End If


                    ' Error rows appear only for files that have an entry in entityErrors, which
                    ' ScanFile adds when a file has errors.
                    If entityErrors.ContainsKey(qcres.Key) Then
                        [of].WriteLine("<tr>")
                        [of].WriteLine("<td colspan=" & Chr(34) & "5" & Chr(34) & ">")
                        [of].WriteLine("<table border=" & Chr(34) & "1" & Chr(34) & "width=" & Chr(34) & "100%" & Chr(34) & ">")
                        [of].WriteLine("<tr>")
                        [of].WriteLine("<td bgcolor=" & Chr(34) & "#FFCCCC" & Chr(34) & " colspan=" & Chr(34) & "6" & Chr(34) & ">" + "*****Errors" + "</td>")
                        [of].WriteLine("</tr>")
                        [of].WriteLine("<td bgcolor=" & Chr(34) & "#FFCCCC" & Chr(34) & ">Element Type (Level / Model)" + "</td>")
                        [of].WriteLine("<td bgcolor=" & Chr(34) & "#FFCCCC" & Chr(34) & ">Invalid Level" + "</td>")
                        [of].WriteLine("<td bgcolor=" & Chr(34) & "#FFCCCC" & Chr(34) & ">Invalid Color" + "</td>")
                        [of].WriteLine("<td bgcolor=" & Chr(34) & "#FFCCCC" & Chr(34) & ">Invalid Weight" + "</td>")
                        [of].WriteLine("<td bgcolor=" & Chr(34) & "#FFCCCC" & Chr(34) & ">Invalid Linestyle" + "</td>")
                        [of].WriteLine("</tr>")

                        For Each entry As KeyValuePair(Of String, clsEntityErrorList) In entityErrors

                            If entry.Key = qcres.Key Then
                                Dim ctr As Integer = 0
                                For ctr = 0 To entry.Value.entErrors.Count - 1
                                    [of].WriteLine("<tr>")
                                    ' With objType msdElementTypeLine (Road) and model Sheet, the
                                    ' cell reads Line (Road / Sheet): the closing parenthesis is
                                    ' removed and added again after the model name.
                                    Dim m As String = entry.Value.entErrors.Values(ctr).objType.Replace(")", "").Replace("msdElementType", "") & " / " & entry.Value.entErrors.Values(ctr).model & ")"
                                    [of].WriteLine("<td>" & m & "</td>")
                                    ' Empty fields are written as a non-breaking space, so the
                                    ' cell is still drawn.
                                    If entry.Value.entErrors.Values(ctr).invalidlayer = "" Then
                                        [of].WriteLine("<td align=" & Chr(34) & "center" & Chr(34) & ">" + "&nbsp; " + "</td>")
                                    Else
                                        [of].WriteLine("<td>" + entry.Value.entErrors.Values(ctr).invalidlayer + "</td>")
                                    End If
                                    If entry.Value.entErrors.Values(ctr).invalidColor = "" Then
                                        [of].WriteLine("<td>" + "&nbsp; " + "</td>")
                                    Else
                                        [of].WriteLine("<td>" + entry.Value.entErrors.Values(ctr).invalidColor + "</td>")
                                    End If
                                    If entry.Value.entErrors.Values(ctr).invalidWeight = "" Then
                                        [of].WriteLine("<td>" + "&nbsp; " + "</td>")
                                    Else
                                        [of].WriteLine("<td>" + entry.Value.entErrors.Values(ctr).invalidWeight + "</td>")
                                    End If
                                    If entry.Value.entErrors.Values(ctr).invalidLineType = "" Then
                                        [of].WriteLine("<td>" + "&nbsp; " + "</td>")
                                    Else
                                        [of].WriteLine("<td>" + entry.Value.entErrors.Values(ctr).invalidLineType + "</td>")
                                    End If
                                    [of].WriteLine("</tr>")
                                Next
                            End If

                        Next

                        [of].WriteLine("</table>")
                        [of].WriteLine("</tr>")

                    End If


                    [of].WriteLine("<br><br>")


                Next
                [of].Close()

                Try
                    Dim fi As New FileInfo(htmlName)
                    If fi.Exists Then
                        ' Opens the HTML file with the default program, and any failure is
                        ' ignored.
                        System.Diagnostics.Process.Start(htmlName)
                    End If
                Catch ex As Exception
                End Try
            End If


            'construct heading info
            Dim pgmVersion As String = getPELTELINVersion()

            ' The structured report is built for every run, detailed or not, from the same
            ' results.
            Dim newreport As New QCReport.QCReportFile
            newreport._QCReportFilename = filename
            newreport._StatusHeader = "PELTELIN QCInspector Status Report " + pgmVersion
            newreport._ReportDate = "Report Date: " + DateTime.Now.ToShortDateString() + " " + DateTime.Now.ToShortTimeString()
            newreport._ReportUser = "Report Run By: " + windowsIdentity.Name
            newreport._QCItems = New List(Of QCReport.QCReportItem)

            For Each qcres As KeyValuePair(Of String, clsFileError) In QCResults
                Dim qcReportItem As New QCReport.QCReportItem
                qcReportItem._DesignFilename = "Filename: " + qcres.Key
                ' Status per file: open failures and invalid names fail at 0%. A folder failure
                ' fails at 0%, judged in detailed runs by isFileInCorrectFolderDetail. A file with
                ' zero counted elements passes, and an invalid rule fails. Otherwise percent is
                ' compared with passFailPercentage.
                If qcres.Value.inValidFilename Then
                    If qcres.Value.lastSavedBy.ToLower.Contains("corrupt") Then
                        qcReportItem._QCStatus = "QC Status: Failed (file is either corrupt or access denied)"
                        qcReportItem._ComplianceString = "Compliance: 0%"
                        qcReportItem._Rule = "Rule: " + qcres.Value.ruleFilename
                    Else
                        qcReportItem._QCStatus = "QC Status: Failed (Invalid Filename)"
                        qcReportItem._ComplianceString = "Compliance: 0%"
                        qcReportItem._Rule = "Rule: N/A (Invalid Filename)"
                    End If
                Else
                    ' Detailed scans keep the folder result in isFileInCorrectFolderDetail.
                    If Not qcres.Value.isFileInCorrectFolder OrElse (detailedReport AndAlso Not qcres.Value.isFileInCorrectFolderDetail) Then
                        qcReportItem._QCStatus = "QC Status: Failed (file not located in correct discipline folder)"
                        qcReportItem._ComplianceString = "Compliance: 0%"
                        qcReportItem._Rule = "Rule: " + qcres.Value.ruleFilename
                    Else

                        If qcres.Value.numEntities = 0 Then
                            qcReportItem._QCStatus = "QC Status: Passed (>=" & passFailPercentage & "): ** No Graphical Elements Found **)"
                            qcReportItem._ComplianceString = "Compliance: 100%"
                            qcReportItem._Rule = "Rule: " + qcres.Value.ruleFilename
                        ElseIf qcres.Value.ruleFilename.ToLower.Contains("invalid") Then
                            qcReportItem._QCStatus = "QC Status: Failed (Invalid Rule)"
                            qcReportItem._ComplianceString = "Compliance: 0%"
                            Dim rule As String = qcres.Value.ruleFilename.ToLower.Replace("invalid rule: ", "").ToLower.Replace(" encountered", "") + " (Invalid Rule)"
                            qcReportItem._Rule = "Rule: " + rule
                        Else
                            If qcres.Value.percent < passFailPercentage Then

                                qcReportItem._QCStatus = "QC Status: Failed (<" & passFailPercentage.ToString() & "%)"
                                qcReportItem._ComplianceString = "Compliance: " + qcres.Value.percent.ToString() + "% (" + qcres.Value.numErrors.ToString() + _
                                      " error(s) out of " + qcres.Value.numEntities.ToString() + " entities checked)"
                            Else

                                qcReportItem._QCStatus = "QC Status: Passed QC (>=" & passFailPercentage.ToString() & "%)"
                                qcReportItem._ComplianceString = "Compliance: " + qcres.Value.percent.ToString() + "%  (" + qcres.Value.numErrors.ToString() + _
                                        " error(s) out of " + qcres.Value.numEntities.ToString() + " entities checked)"

                            End If
                            qcReportItem._Rule = "Rule: " + qcres.Value.ruleFilename
                        End If
                    End If
                End If
                qcReportItem._LastModifiedUser = "Last Modified By: " + qcres.Value.lastSavedBy
                qcReportItem._LastModifiedDate = "Last Modified Date: " + qcres.Value.lastModifiedDate

                If Not qcres.Value.fileExceptions Is Nothing AndAlso qcres.Value.fileExceptions.Count > 0 Then


                    For Each xentry As KeyValuePair(Of String, exceptionEntry) In qcres.Value.fileExceptions
                        Dim qcExcpeption As New QCReport._ExceptionEntry
                        qcExcpeption.description = xentry.Value.description
                        qcExcpeption.numEntries = xentry.Value.numentries
                        ' The numeric count is assigned to the text field, and Visual Basic
                        ' converts it to its decimal text.
                        qcExcpeption.numEntriesString = qcExcpeption.numEntries
                        qcReportItem._ExceptionList.Add(xentry.Key, qcExcpeption)
                    Next

                End If

                ' The hash text is empty when the file could not be read during the scan.
                qcReportItem._HashCodeString = "SHA Hashcode: " & qcres.Value.fileHash

                newreport._QCItems.Add(qcReportItem)


            Next
            newreport.WriteQCReportFile(filename)
            newreport.GenerateReportHashcode()

            Try
                Dim outInfo As New System.IO.FileInfo(filename)
                If outInfo.Exists = True Then
                    ' Opens the report with the default program for its extension, and any failure
                    ' is ignored.
                    System.Diagnostics.Process.Start(filename)
                End If
            Catch ex As Exception


            End Try

            Dim clearNotifyMessageDeets As New NotifyMessageDetails(OutputMessagePriority.None,
                                                              "Loading QC Completed",
                                                              "QC Report Completed, Output file: " & filename & "created",
                                                              NotifyTextAttributes.WindowDialog,
                                                              OutputMessageAlert.Dialog)
            NotificationManager.OutputMessage(clearNotifyMessageDeets)

        End If

    End Sub


    ''' <summary>
    ''' Builds a path to version.txt by replacing a fixed install-folder tail in the lower-cased
    ''' assembly path, then reads the first line of that file. The result is returned in
    ''' parentheses. When the file is missing or cannot be read, the fallback message is returned,
    ''' also in parentheses.
    ''' </summary>
    Public Shared Function getPELTELINVersion() As String


        Dim version As String = "PELTELIN Software Version information not found"
        Dim devLocation As String = System.Reflection.Assembly.GetExecutingAssembly().Location.ToLower()
        Dim prodLocation As String = devLocation.ToLower().Replace("organization-civil\peltelin\apps\ustnqcinspector\connectqcinspector.dll", "version.txt")

        If IO.File.Exists(prodLocation) Then
            Try
                Dim sr As New IO.StreamReader(prodLocation)
                version = sr.ReadLine()
                sr.Close()
            Catch ex As System.Exception

            End Try
        End If

        Return "(" + version + ")"
    End Function

    ''' <summary>
    ''' Create full path report file name
    ''' </summary>
    ''' <param name="filename">Name html file will be saved as</param>
    ''' <param name="folder">Location file will be saved in</param>
    ''' <returns>Report filename</returns>
    ''' <remarks></remarks>
    Public Shared Function goodReportFilename(ByVal filename As String,
                                              ByVal folder As String) As String

        ' Resolves the report path. An empty name gives QCInspectorReport.txt, a name containing a
        ' backslash is taken as a path in its own right, and any other name goes in folder. Both
        ' the default name and plain names go into folder\eng_data when that folder exists. A
        ' missing extension gets .txt, so myrep with eng_data present becomes
        ' folder\eng_data\myrep.txt. checkForOverwrite has the last word and may return an empty
        ' string.
        Dim fileinfo As FileInfo
        Dim directoryinfo As DirectoryInfo
        Dim outFilename1 As String = ""

        If filename = "" Then
            directoryinfo = New DirectoryInfo(folder + "\eng_data")
            If directoryinfo.Exists Then
                fileinfo = New FileInfo(directoryinfo.FullName + "\QCInspectorReport.txt")
            Else
                fileinfo = New FileInfo(folder + "\QCInspectorReport.txt")
            End If

        Else
            Try

                If filename.Contains("\") = True Then
                    'filename might contain full path – test for this
                    fileinfo = New FileInfo(filename)
                Else
                    directoryinfo = New DirectoryInfo(folder + "\eng_data")
                    If directoryinfo.Exists Then
                        fileinfo = New FileInfo(directoryinfo.FullName + "\" + filename)
                    Else
                        fileinfo = New FileInfo(folder + "\" + filename)
                    End If

                End If
            Catch ex As System.ArgumentException
                ' FileInfo throws ArgumentException for a name it rejects. The empty return makes
                ' QCBatch show its dialog again.
                MsgBox(filename + ": is invalid" + vbLf + "Enter a valid filename", MsgBoxStyle.Critical)
                Return ""
            End Try

        End If


        If fileinfo.Extension = "" Then
            outFilename1 = fileinfo.FullName + ".txt"
        Else
            outFilename1 = fileinfo.FullName
        End If

        Return checkForOverwrite(outFilename1)

    End Function

    ''' <summary>
    ''' Check if output repot will delete an existing file with the same name
    ''' </summary>
    ''' <param name="filename">Name of report file</param>
    ''' <returns>Filename that will be used by the method.</returns>
    ''' <remarks></remarks>
    Private Shared Function checkForOverwrite(ByVal filename As String) As String
        ' For an existing file, Yes keeps the name, No inserts the first free counter before the
        ' extension, and Cancel returns an empty string so the caller does not write. For example,
        ' if report.txt and report1.txt both exist, No gives report2.txt. A name that does not
        ' exist is returned as it is.
        Dim fInfo As New System.IO.FileInfo(filename)
        If fInfo.Exists Then
            Dim choice As MsgBoxResult = MsgBox(filename & " already exists." & vbLf & "Do you want to replace it? (Yes)" + vbLf + "Increment filename (No)", MsgBoxStyle.YesNoCancel)

            If choice = MsgBoxResult.Yes Then
                Return filename
            ElseIf choice = MsgBoxResult.No Then

                Dim newInfo As FileInfo
                Dim justName As String
                Dim foundUnused As Boolean = False
                Dim fileCounter As Integer = 1
                While (foundUnused = False)

                    justName = fInfo.FullName.Replace(fInfo.Extension, "")
                    newInfo = New FileInfo(justName & (fileCounter.ToString()) & fInfo.Extension)
                    If newInfo.Exists Then
                        fileCounter += 1

                    Else
                        filename = newInfo.FullName
                        Return filename
                    End If

                End While

            Else
                Return ""

            End If
        Else
            Return filename
        End If
        Return ""
    End Function

End Class
