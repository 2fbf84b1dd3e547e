Imports Bentley.MstnPlatformNET.InteropServices
Imports QC = uStnQCInspector.uStnQCInspector

''' <summary>
''' One test a job, through the key-ins as the host runs them.
''' </summary>
<Collection("host")>
Public Class JobTests

    ''' <summary>
    ''' These are four elements in model Design; the tests expect two of them to count as errors,
    ''' which gives 2 / 4 = 50%.
    ''' </summary>
    Private Shared ReadOnly Failing As String() = {"level CL_Const_dp 101", "level EOP_dp 102", "level Sketch 50", "model Design",
        "line level=CL_Const_dp color=3", "line level=EOP_dp", "line level=EOP_dp", "shape level=Sketch"}

    <Fact>
    Public Sub QuickShowsTheGridOfAFailingFileAndTheMessageOfACleanOne()
        ' The second file holds a single line on a defined level, so checking it should give 100%
        ' with one element scanned.
        Dim root As String = MakeProject(Dgn("roadway/dsgnrd01.dgn", Failing), Dgn("roadway/dsgnrd02.dgn", "level EOP_dp 102", "line level=EOP_dp"))
        Start(Path.Combine(root, "roadway/dsgnrd01.dgn"))
        Try
            Host.RunKeyin("QC QUICK")
            Dim grid As frmDataGridView = OpenWindows(Of frmDataGridView)().Single()
            Assert.Equal("QC Status: Failed (<90%)", grid.lblCritical.Text)
            Assert.Equal("Rule: roadway", grid.LabelRulename.Text)
            Assert.StartsWith("QC Compliance: 50%   (2 error(s) out of 4 elements checked)", grid.lblStatus.Text)
            Assert.Equal(2, grid.DataGridView1.Rows.Count)
            ' The first row is expected to show the colour 3 given to the CL_Const_dp line, and
            ' the second row the shape on level Sketch.
            Assert.Equal("3", grid.DataGridView1.Rows(0).Cells(3).Value)
            Assert.Equal("Sketch", grid.DataGridView1.Rows(1).Cells(2).Value)
            Assert.Equal("04", grid.DataGridView1.Rows(1).Cells(6).Value)
        Finally
            CloseWindows()
        End Try

        ' The key-in switches the active file; a clean file checked with QC QUICK gives a message
        ' instead of a grid window.
        Host.RunKeyin("rd=" & Path.Combine(root, "roadway/dsgnrd02.dgn"))
        Dim seen As List(Of String) = Watch(Sub() Host.RunKeyin("QC QUICK"))
        Assert.Contains(seen, Function(s) s.Contains("Compliance: 100%") AndAlso s.Contains("Number of Elements Scanned: 1"))
        Assert.Empty(OpenWindows(Of frmDataGridView)())
    End Sub

    <Fact>
    Public Sub VersionShowsTheAddInVersion()
        ' The fixture sets the format version 8.11, and QC FILEVERSION is expected to report it as
        ' 8:11 (Select Series).
        Start(Path.Combine(MakeProject(Dgn("roadway/dsgnrd01.dgn", "version 8 11")), "roadway/dsgnrd01.dgn"))
        Dim seen As List(Of String) = Watch(Sub() Host.RunKeyin("QC VERSION"))
        Assert.Matches("^QCInspector: QCInspector Suite version: \d+\.\d+\.\d+\.\d+\nCopyright PELTELIN 2020", seen.Single())
        seen = Watch(Sub() Host.RunKeyin("QC FILEVERSION"))
        Assert.Equal(": Dgn version: 8:11 (Select Series)", seen.Single())
    End Sub

    ''' <summary>
    ''' Three lines on EOP_dp and a shape on Sketch; the tests expect one error in four from this,
    ''' which gives 75%.
    ''' </summary>
    Private Shared ReadOnly OneErrorInFour As String() = {"level EOP_dp 102", "level Sketch 50", "model Design",
        "line level=EOP_dp", "line level=EOP_dp", "line level=EOP_dp", "shape level=Sketch"}

    <Fact>
    Public Sub LoadingReadsTheStandardsAndTheCloseTimeOrDisablesChecking()
        Start(Path.Combine(MakeProject(Dgn("roadway/dsgnrd01.dgn", OneErrorInFour)), "roadway/dsgnrd01.dgn"))
        ' LoadWith replaces the shared add-in instance, so the instance is kept here and put back
        ' in the Finally block.
        Dim harnessAddIn As QC = QC.GetApp()
        Dim saved As TextWriter = Console.Out
        Dim output As New StringWriter()
        Try
            Console.SetOut(output)
            ' Sentinel values are set first so that the assertions prove the load actually changed
            ' them.
            QC.validRuleFile = False
            QC.CloseDialogTime = 99
            Assert.Empty(LoadWith(StandardsFolder, Nothing))
            Assert.True(QC.validRuleFile)
            Assert.Contains("Loading QC Rules", output.ToString())
            ' With the close time variable unset the load gives 2; the value "5" gives 5, while
            ' "0" turns on suppressFileCloseCheck instead.
            Assert.Equal(2, QC.CloseDialogTime)
            LoadWith(StandardsFolder, "5")
            Assert.Equal(5, QC.CloseDialogTime)
            QC.suppressFileCloseCheck = False
            LoadWith(StandardsFolder, "0")
            Assert.True(QC.suppressFileCloseCheck)

            output = New StringWriter()
            Console.SetOut(output)
            QC.validRuleFile = False
            ' A project with no files has no standards, so the load must fail, print no "Loading
            ' QC Rules" and name standardsData\CADDStandards.xml in its single message.
            Dim seen As List(Of String) = LoadWith(MakeProject(), Nothing)
            Assert.False(QC.validRuleFile)
            Assert.DoesNotContain("Loading QC Rules", output.ToString())
            Assert.Matches("Unable to read standards from: .*standardsData\\CADDStandards\.xml$", seen.Single())
            seen = Watch(Sub() Host.RunKeyin("QC QUICK"))
            ' Once the rule file has been marked invalid, QC QUICK refuses to run.
            Assert.EndsWith(": Invalid Rule file detected, processing has stopped", seen.Single())
        Finally
            Console.SetOut(saved)
            ' The environment variables and shared fields are process-wide, so they are restored
            ' here for the other tests in the host collection.
            Environment.SetEnvironmentVariable("PELTELIN_CE_STANDARDS", StandardsFolder)
            Environment.SetEnvironmentVariable("QCInspectorCloseTime", Nothing)
            QC.validRuleFile = True
            QC.suppressFileCloseCheck = True
            QC.CloseDialogTime = 1
            QC.s_App = harnessAddIn
        End Try
    End Sub

    <Fact>
    Public Sub SwitchingFilesChecksTheFileLeftUnlessStopped()
        Dim root As String = MakeProject(Dgn("roadway/dsgnrd01.dgn", Failing), Dgn("roadway/dsgnrd02.dgn", OneErrorInFour))
        Dim failed As String = Path.Combine(root, "roadway/dsgnrd01.dgn")
        Dim switchTo As String = "rd=" & Path.Combine(root, "roadway/dsgnrd02.dgn")
        Start(failed)
        Try
            ' The close check is turned on so that leaving the failing file reports its 50%
            ' compliance.
            QC.suppressFileCloseCheck = False
            Assert.Equal("QC Check: File: " & failed & vbLf & vbLf & "Compliance: 50%", Watch(Sub() Host.RunKeyin(switchTo)).Single())
            Host.RunKeyin("QC STOP")
            ' After QC STOP, switching back from dsgnrd02 gives no message even though that file
            ' fails at 75%.
            Assert.Empty(Watch(Sub() Host.RunKeyin("rd=" & failed)))
            Host.RunKeyin("QC START")
            ' After QC START, leaving dsgnrd01 is reported again with the same 50% message.
            Assert.Equal("QC Check: File: " & failed & vbLf & vbLf & "Compliance: 50%", Watch(Sub() Host.RunKeyin(switchTo)).Single())
        Finally
            QC.suppressFileCloseCheck = True
            ' restarted is reset to False so that later tests start from that value.
            QC.restarted = False
        End Try
    End Sub

    <Fact>
    Public Sub CheckShowsTheResultInTheSelfClosingFormForAnyFile()
        Dim root As String = MakeProject(Dgn("roadway/dsgnrd01.dgn", Failing), Dgn("roadway/dsgnrd02.dgn", OneErrorInFour), Dgn("roadway/dsgnrd03.dgn", "level EOP_dp 102", "line level=EOP_dp"))
        Dim active As String = Path.Combine(root, "roadway/dsgnrd01.dgn")
        Dim other As String = Path.Combine(root, "roadway/dsgnrd02.dgn")
        Dim clean As String = Path.Combine(root, "roadway/dsgnrd03.dgn")
        Start(active)
        ' QC CHECK reports the active file in a message and opens no grid window.
        Assert.Equal("QC Check: File: " & active & vbLf & vbLf & "Compliance: 50%", Watch(Sub() Host.RunKeyin("QC CHECK")).Single())
        Assert.Empty(OpenWindows(Of frmDataGridView)())
        Assert.Equal("QC Check: File: " & other & vbLf & vbLf & "Compliance: 75%", Watch(Sub() KeyinCommands.QCQuick(other, False, True)).Single())
        ' Only the clean file adds "Number of Elements Scanned" after a CR LF; the failing ones
        ' end at their compliance.
        Assert.Equal("QC Check: File: " & clean & vbLf & vbLf & "Compliance: 100%" & vbCrLf & "Number of Elements Scanned: 1", Watch(Sub() KeyinCommands.QCQuick(clean, False, True)).Single())
        Assert.Equal(active, Utilities.ComApp.ActiveDesignFile.FullName)
    End Sub

    <Fact>
    Public Sub LegacyListsElementsOnInactiveLevelsInOneGrid()
        ' Two of the four elements lie on the _OLD levels, so the expected text is 2 elements out
        ' of 4 checked.
        Start(Path.Combine(MakeProject(Dgn("roadway/dsgnrd03.dgn", "level CL_Const_dp 101", "level CL_Const_OLD 190", "level EOP_OLD 191",
            "model Design", "line level=CL_Const_dp", "line level=CL_Const_OLD", "shape level=EOP_OLD", "line level=CL_Const_dp")), "roadway/dsgnrd03.dgn"))
        Try
            Host.RunKeyin("QC LEGACY")
            Dim grid As frmTranslationGridView = OpenWindows(Of frmTranslationGridView)().Single()
            Assert.Equal("Legacy Levels: 2 elements out of 4 elements checked" & vbCrLf & "Rule: roadway", grid.lblStatus.Text)
            Assert.Equal("Critical File Status: Critical", grid.lblCritical.Text)
            Assert.Equal({"CL_Const_OLD", "EOP_OLD"}, grid.DataGridView1.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(2).Value)).ToArray())
            ' A second QC LEGACY is expected to give no message and to leave the one grid window
            ' as the only one open.
            Assert.Empty(Watch(Sub() Host.RunKeyin("QC LEGACY")))
            Assert.Single(OpenWindows(Of frmTranslationGridView)())
        Finally
            CloseWindows()
        End Try
    End Sub

    <Fact>
    Public Sub BatchWritesTheReportOfTheFilesPicked()
        ' Each extra file targets one report outcome: a Temp_Detour line that matches the
        ' exception row, a name that fails, an unreadable file, and a drainage file placed in the
        ' roadway folder.
        Dim root As String = MakeProject(Dgn("roadway/dsgnrd01.dgn", Failing),
            Dgn("roadway/dsgnrd05.dgn", "level EOP_dp 102", "level Temp_Detour 51", "model Design", "line level=EOP_dp", "line level=Temp_Detour color=5 weight=2 style=Dashed"),
            Dgn("roadway/sketch01.dgn", "level Sketch 50", "line level=Sketch"),
            Dgn("roadway/dsgnrd09.dgn", "unreadable"),
            Dgn("roadway/drgrd02.dgn", "level StormPipe_dp 201", "line level=StormPipe_dp"),
            Dgn("roadway/eng_data/roadway_exception.csv", "TempDetour,Temporary detour,Temp_Detour,5,2,Dashed"))
        Dim folder As String = Path.Combine(root, "roadway")
        Start(Path.Combine(folder, "dsgnrd01.dgn"))
        Try
            ' Cancelling the picker writes no report, so eng_data still holds only the exception
            ' csv, yet suppressFileCloseCheck is still expected to be False afterwards.
            Watch(Sub() Host.RunKeyin("QC BATCH"), Press(DialogResult.Cancel))
            Assert.Single(Directory.GetFiles(Path.Combine(folder, "eng_data")))
            Assert.False(QC.suppressFileCloseCheck)

            Watch(Sub() Host.RunKeyin("QC BATCH"), PickFiles("qa", False))
            Dim lines As String() = File.ReadAllLines(Path.Combine(folder, "eng_data", "qa.txt"))
            ' Each file's block is found by its Filename line, and the status, compliance and rule
            ' lines are expected to follow it in that order.
            Dim at As Integer = Array.IndexOf(lines, "Filename: " & Path.Combine(folder, "dsgnrd01.dgn"))
            Assert.Equal({"QC Status: Failed (<90%)", "Compliance: 50% (2 error(s) out of 4 entities checked)", "Rule: roadway"}, lines.Skip(at + 1).Take(3).ToArray())
            Assert.Contains("SHA Hashcode: " & KeyinCommands.CalcHash(Path.Combine(folder, "dsgnrd01.dgn")), lines)
            Assert.Contains("Exception: TempDetour (1) Temporary detour", lines)
            Assert.Equal("QC Status: Failed (Invalid Filename)", lines(Array.IndexOf(lines, "Filename: " & Path.Combine(folder, "sketch01.dgn")) + 1))
            Assert.Equal("QC Status: Failed (file is either corrupt or access denied)", lines(Array.IndexOf(lines, "Filename: " & Path.Combine(folder, "dsgnrd09.dgn")) + 1))
            Assert.False(File.Exists(Path.Combine(folder, "eng_data", "qa.txt.html")))

            Watch(Sub() Host.RunKeyin("QC BATCH"), PickFiles("detail", True))
            lines = File.ReadAllLines(Path.Combine(folder, "eng_data", "detail.txt"))
            Assert.Equal("QC Status: Failed (file not located in correct discipline folder)", lines(Array.IndexOf(lines, "Filename: " & Path.Combine(folder, "drgrd02.dgn")) + 1))
            Assert.True(File.Exists(Path.Combine(folder, "eng_data", "detail.txt.html")))
        Finally
            QC.suppressFileCloseCheck = True
        End Try
    End Sub

    <Fact>
    Public Sub BatchReportNamesDefaultToEngDataAndAvoidOverwriting()
        Dim folder As String = Path.Combine(MakeProject(Dgn("roadway/eng_data/report.txt", "old")), "roadway")
        Dim engData As String = Path.Combine(folder, "eng_data")
        ' An empty name falls back to QCInspectorReport.txt, and a bare name gets .txt, both in
        ' eng_data.
        Assert.Equal(Path.Combine(engData, "QCInspectorReport.txt"), KeyinCommands.goodReportFilename("", folder))
        Assert.Equal(Path.Combine(engData, "qa.txt"), KeyinCommands.goodReportFilename("qa", folder))
        Dim chosen As String = Nothing
        Watch(Sub() chosen = KeyinCommands.goodReportFilename("report", folder), Press(DialogResult.No))
        Assert.Equal(Path.Combine(engData, "report1.txt"), chosen)
        Watch(Sub() chosen = KeyinCommands.goodReportFilename("report", folder), Press(DialogResult.Cancel))
        Assert.Equal("", chosen)
    End Sub

    <Fact>
    Public Sub ProjectWritesTheProjectReportOfEveryDesignFile()
        Dim root As String = MakeProject(Dgn("roadway/dsgnrd01.dgn", OneErrorInFour), Dgn("drainage/dsgnrd04.dgn", OneErrorInFour))
        Dim report As String = Path.Combine(root, "_meta_info", "ProjectQCReport.txt")
        Start(Path.Combine(root, "roadway/dsgnrd01.dgn"))
        ' Both key-ins must produce the same report in _meta_info.
        For Each keyin As String In {"QC PROJECT", "QC PROJECT GRAPHICAL"}
            File.Delete(report)
            Watch(Sub() Host.RunKeyin(keyin), SelectProject(root))
            Dim lines As String() = File.ReadAllLines(report)
            Assert.Equal("QC Status: Failed (<90%)", lines(Array.IndexOf(lines, "Filename: " & Path.Combine(root, "roadway/dsgnrd01.dgn")) + 1))
            ' The roadway file fails on the 90% mark with 75%, while the same content in drainage
            ' fails the discipline-folder check.
            Assert.Equal("QC Status: Failed (file not located in correct discipline folder)", lines(Array.IndexOf(lines, "Filename: " & Path.Combine(root, "drainage/dsgnrd04.dgn")) + 1))
        Next

        File.Delete(report)
        ' A folder without _meta_info is rejected, and the rejection is expected as the last
        ' message.
        Assert.Equal(": The selected folder is not a valid project folder: no _meta_info folder detected",
                     Watch(Sub() Host.RunKeyin("QC PROJECT"), SelectProject(Path.Combine(root, "roadway"))).Last())
        ' Cancelling the folder selection gives exactly one message and no report file.
        Assert.Single(Watch(Sub() Host.RunKeyin("QC PROJECT"), Press(DialogResult.Cancel)))
        Assert.False(File.Exists(report))
    End Sub

    <Fact>
    Public Sub HashesFilesAndSavesTheKeyinTable()
        Dim folder As String = MakeProject(Dgn("empty.txt"))
        File.WriteAllText(Path.Combine(folder, "abc.txt"), "abc")
        ' These are the SHA-1 digests of "abc" and of empty input, written as five dash-separated
        ' groups of eight hex digits; a missing file gives "0".
        Assert.Equal("A9993E36-4706816A-BA3E2571-7850C26C-9CD0D89D", KeyinCommands.CalcHash(Path.Combine(folder, "abc.txt")))
        Assert.Equal("DA39A3EE-5E6B4B0D-3255BFEF-95601890-AFD80709", KeyinCommands.CalcHash(Path.Combine(folder, "empty.txt")))
        Assert.Equal("0", KeyinCommands.CalcHash(Path.Combine(folder, "missing.txt")))
        QC.SaveToDisk("commands.xml", Path.Combine(folder, "commands.xml"))
        ' The table saved from the add-in must match src/commands.xml byte for byte.
        Assert.Equal(File.ReadAllBytes(Path.Combine(RepoRoot, "src", "commands.xml")), File.ReadAllBytes(Path.Combine(folder, "commands.xml")))
    End Sub

    ''' <summary>
    ''' Loads the add-in again as the host does, inside Watch, with the standards folder and the
    ''' close time variable given (Nothing: unset); the new instance's file-change handler is dropped.
    ''' </summary>
    Private Function LoadWith(ByVal standards As String, ByVal closeTime As String) As List(Of String)
        ' Passing Nothing removes the variable, which is how a test runs with it unset.
        Environment.SetEnvironmentVariable("PELTELIN_CE_STANDARDS", standards)
        Environment.SetEnvironmentVariable("QCInspectorCloseTime", closeTime)
        Dim seen As List(Of String) = Watch(AddressOf LoadAddIn)
        ' The handler is dropped so that the reloaded instance does not also react when a later
        ' test switches files.
        QC.GetApp().DropHandler()
        Return seen
    End Function

    ''' <summary>Answers the QC Batch picker with a report name and the Detailed Report box.</summary>
    Private Function PickFiles(ByVal reportName As String, ByVal detailed As Boolean) As Action(Of Form)
        ' The dialog handler fills in the picker's fields and then closes the form with OK.
        Return Sub(f)
                   CType(f, frmFolderPicker).txtReportName.Text = reportName
                   CType(f, frmFolderPicker).cbDetailedReport.Checked = detailed
                   f.DialogResult = DialogResult.OK
               End Sub
    End Function

    ''' <summary>Answers Select Project with a folder and OK.</summary>
    Private Function SelectProject(ByVal folder As String) As Action(Of Form)
        ' Clicking OK runs the form's own OK handler rather than just setting DialogResult.
        Return Sub(f)
                   CType(f, frmSelectProject).txtFolder.Text = folder
                   CType(f, frmSelectProject).btnOK.PerformClick()
               End Sub
    End Function

End Class
