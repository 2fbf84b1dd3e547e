Imports uStnQCInspector.FileCustomDataItems
Imports QC = uStnQCInspector.uStnQCInspector

''' <summary>
''' One test a group of rules the jobs rest on, through KeyinCommands' public Shared functions on
''' small design files.
''' </summary>
<Collection("host")>
Public Class RuleTests

    ''' <summary>
    ''' Makes file the active design file and scans it with ScanFile (no window may appear); errors
    ''' gets the file's element errors, Nothing when none were stored.
    ''' </summary>
    Private Shared Function Scan(ByVal file As String, ByRef errors As clsEntityErrorList, Optional ByVal detailReport As Boolean = True) As clsFileError
        ' Start loads the add-in only on its first call, then sets the file-change check off and
        ' the dialog time to one second. Later tests in the collection can therefore call it again
        ' without reloading.
        Start(file)
        Dim all As New Dictionary(Of String, clsEntityErrorList)
        Dim result As clsFileError = Nothing
        ' Watch returns every window shown while ScanFile runs. Assert.Empty therefore fails the
        ' test if the scan opens any dialog, modal or not, and a modal one would already have been
        ' answered OK.
        Assert.Empty(Watch(Sub() result = KeyinCommands.ScanFile(file, all, detailReport, False, False, New List(Of String), False)))
        ' TryGetValue sets errors to Nothing when the file has no entry, so a list from an earlier
        ' Scan call never carries over.
        all.TryGetValue(file, errors)
        Return result
    End Function

    ''' <summary>Each error of the list as its fields picked by show, in the order recorded.</summary>
    Private Shared Function Rows(ByVal errors As clsEntityErrorList, ByVal show As Func(Of clsEntityError, String)) As String()
        ' errors must not be Nothing here, so call Rows only when the scan stored errors for the
        ' file.
        Return errors.entErrors.Values.Select(show).ToArray()
    End Function

    <Fact>
    Public Sub CompliancePercentIsTruncatedAndAnyErrorStaysBelow100()
        ' This file has ten thousand good lines and one on Junk. 10000/10001 is 99.99, which
        ' rounding would lift to 100.
        Dim big As String() = {"level EOP_dp 102", "level Junk 5", "line level=Junk"}.Concat(Enumerable.Repeat("line level=EOP_dp", 10000)).ToArray()
        Dim root As String = MakeProject(
            Dgn("roadway/dsgnrd01.dgn", {"level EOP_dp 102", "level Junk 5"}.Concat(Enumerable.Repeat("line level=EOP_dp", 4)).Concat(Enumerable.Repeat("line level=Junk", 3)).ToArray()),
            Dgn("roadway/dsgnrd02.dgn", big),
            Dgn("roadway/dsgnrd03.dgn", "level Junk 5", "line level=Junk", "line level=Junk"),
            Dgn("roadway/dsgnrd04.dgn", "level EOP_dp 102", "line level=EOP_dp"))
        Dim errors As clsEntityErrorList = Nothing
        ' errors is shared and overwritten by each Scan; only the file results are checked.
        Dim results As clsFileError() = {1, 2, 3, 4}.Select(Function(i) Scan(Path.Combine(root, "roadway/dsgnrd0" & i & ".dgn"), errors)).ToArray()
        ' Level lines are not counted as entities. dsgnrd01 has 4 good lines and 3 Junk lines, so
        ' 4/7 = 57.1, kept as 57. dsgnrd02 stays at 99 with one error, an all-bad file gives 0,
        ' and an error-free file gives 100.
        Assert.Equal({"57 3/7", "99 1/10001", "0 2/2", "100 0/1"}, results.Select(Function(r) r.percent & " " & r.numErrors & "/" & r.numEntities))
    End Sub

    <Fact>
    Public Sub TwoDLevelsPassByStandardNameOrNumberAndOpenRuleSkipsTheTest()
        Dim root As String = MakeProject(
            Dgn("roadway/dsgnrd01.dgn", "level EOP_dp 102", "level curb_dp 7", "level Pave 103", "level _civil_construction 8",
                "line level=EOP_dp", "line level=curb_dp", "line level=Pave", "line level=_civil_construction"),
            Dgn("roadway/misc01.dgn", "level Junk 5", "line level=Junk"))
        Dim errors As clsEntityErrorList = Nothing
        Dim result As clsFileError = Scan(Path.Combine(root, "roadway/dsgnrd01.dgn"), errors)
        ' Of the four lines only the curb_dp one is recorded, shown with its level in parentheses
        ' after the element type.
        Assert.Equal(4, result.numEntities)
        Assert.Equal(1, result.numErrors)
        Assert.Equal({"msdElementTypeLine (curb_dp) curb_dp"}, Rows(errors, Function(e) e.objType & " " & e.invalidlayer))

        ' misc01 falls under the open rule, so its Junk line is counted but not failed: 0 errors
        ' out of 1 gives 100.
        result = Scan(Path.Combine(root, "roadway/misc01.dgn"), errors)
        Assert.Equal("open 100 0/1", result.ruleFilename & " " & result.percent & " " & result.numErrors & "/" & result.numEntities)
    End Sub

    <Fact>
    Public Sub ThreeDModelsAllowOnlyStandardModelLevelsAndCaptureTheFeature()
        ' Dgn only writes lines, so it also makes the exception CSV, whose Tmp3D row excuses
        ' elements on Tmp_pm.
        Dim root As String = MakeProject(Dgn("roadway/dsgnrd01.dgn",
            "level Pavement_pm 120", "level Curb_dp 104", "level Text_Roadway_dp 106", "level Foo_pm 5", "level Road 121", "level Tmp_pm 7", "model Design-3d",
            "line level=Pavement_pm", "line level=Curb_dp feature=Curb definition=Curb>~Lin", "line level=Text_Roadway_dp",
            "line level=Foo_pm", "line level=Road", "line level=Tmp_pm"),
            Dgn("roadway/eng_data/roadway_exception.csv", "Tmp3D,Temporary,Tmp_pm,-1,-1,Style_ByLevel"))
        Dim errors As clsEntityErrorList = Nothing
        Dim result As clsFileError = Scan(Path.Combine(root, "roadway/dsgnrd01.dgn"), errors)
        ' Of the six lines, Tmp_pm is excused, Pavement_pm and Road pass, and Curb_dp,
        ' Text_Roadway_dp and Foo_pm fail in the 3D model.
        Assert.Equal(6, result.numEntities)
        Assert.Equal(3, result.numErrors)
        Assert.Equal(1, result.fileExceptions("Tmp3D").numentries)
        ' The definition "Curb>~Lin" is stored as "Curb". Text_Roadway_dp gets the "No feature"
        ' placeholders, Foo_pm keeps empty feature fields, and each row keeps its model name.
        Assert.Equal({"Curb_dp Curb Curb Design-3d", "Text_Roadway_dp No feature name No feature definition Design-3d", "Foo_pm   Design-3d"},
                     Rows(errors, Function(e) e.invalidlayer & " " & e.featureName & " " & e.featureDefinition & " " & e.model))
    End Sub

    <Fact>
    Public Sub CriticalLevelNeedsByLevelColorWeightAndStyle()
        Dim root As String = MakeProject(Dgn("roadway/dsgnrd01.dgn", "level CL_Const_dp 101", "level EOP_dp 102",
            "line level=CL_Const_dp color=3", "line level=CL_Const_dp weight=2", "line level=CL_Const_dp style=Dashed",
            "line level=CL_Const_dp", "line level=EOP_dp color=3 weight=2 style=Dashed"))
        Dim errors As clsEntityErrorList = Nothing
        Dim result As clsFileError = Scan(Path.Combine(root, "roadway/dsgnrd01.dgn"), errors)
        ' Each of the first three CL_Const_dp lines overrides one symbology field and fails with
        ' only that field set. The plain line passes, and the EOP_dp line may override all three.
        Assert.Equal(5, result.numEntities)
        Assert.Equal({"3||", "|2|", "||Dashed"}, Rows(errors, Function(e) e.invalidColor & "|" & e.invalidWeight & "|" & e.invalidLineType))
        ' Element ids count from 1 in line order with level lines skipped, so the failing ids are
        ' 1, 2 and 3.
        Assert.Equal({"1", "2", "3"}, errors.entErrors.Keys.Select(Function(id) id.Low.ToString()))

        ' A critical level known by its standard name under another number.
        File.WriteAllLines(Path.Combine(root, "roadway/dsgnrd02.dgn"), {"level CL_Const_dp 555", "line level=CL_Const_dp color=3"})
        ' The number 555 differs from 101, yet the colour override still fails.
        result = Scan(Path.Combine(root, "roadway/dsgnrd02.dgn"), errors)
        Assert.Equal({"3||"}, Rows(errors, Function(e) e.invalidColor & "|" & e.invalidWeight & "|" & e.invalidLineType))
    End Sub

    <Fact>
    Public Sub CellSubElementsCountAndFailWithoutExceptions()
        Dim root As String = MakeProject(
            Dgn("roadway/dsgnrd01.dgn", "level EOP_dp 102", "level Junk 5",
                "cellheader level=EOP_dp", "line level=EOP_dp", "line level=Junk", "end", "line level=Junk"),
            Dgn("roadway/eng_data/roadway_exception.csv", "Tmp,Temporary,Junk,-1,-1,Style_ByLevel"))
        Dim errors As clsEntityErrorList = Nothing
        Dim result As clsFileError = Scan(Path.Combine(root, "roadway/dsgnrd01.dgn"), errors)
        ' There are four entities and one error. The top-level Junk line is excused by Tmp, but
        ' the Junk line inside the cell fails and is marked as a cell sub-element in objType.
        Assert.Equal(4, result.numEntities)
        Assert.Equal(1, result.numErrors)
        Dim err As clsEntityError = errors.entErrors.Values.Single()
        Assert.Equal("msdElementTypeLine [Cell sub-element]  (Junk)", err.objType)
        Assert.True(err.isCellSubElement)
        Assert.Equal(1, result.fileExceptions("Tmp").numentries)
    End Sub

    <Fact>
    Public Sub NamedExceptionsLoadUpToTheMaximumAndExcuseMatchingElements()
        ' "bad,line" and the row with an empty description are not loaded, so E1 is the first
        ' exception. E2 to E10 name unused levels, and E11 and E12 both name Late.
        Dim csv As String() = {"roadway/eng_data/roadway_exception.csv", "bad,line", "NoDesc,,Junk,-1,-1,Style_ByLevel", "E1,Temporary detour,Junk,-1,-1,Style_ByLevel"}
        csv = csv.Concat(Enumerable.Range(2, 9).Select(Function(i) "E" & i & ",d,L" & i & ",-1,-1,Style_ByLevel")).Concat({"E11,d,Late,-1,-1,Style_ByLevel", "E12,d,Late,-1,-1,Style_ByLevel"}).ToArray()
        Dim root As String = MakeProject(csv, Dgn("roadway/dsgnrd01.dgn", "level Junk 5", "level Late 6", "line level=Junk", "line level=Junk", "line level=Late"))
        Dim file As String = Path.Combine(root, "roadway/dsgnrd01.dgn")
        Start(file)

        ' The list may reach maxExceptions + 1 before the next valid line stops the read.
        Dim list As New List(Of ruleExceptions)
        KeyinCommands.loadExceptions("roadway", file, list)
        ' The list holds eleven entries, E1 to E11: E12 is never read, and the status message
        ' reports the cap of 10.
        Assert.Equal(Enumerable.Range(1, 11).Select(Function(i) "E" & i), list.Select(Function(x) x.name))
        Assert.Equal("Exception file contains more than maximum allowed exceptions (10): Only first (10) will be processed", QC.m_App.MessageCenter.StatusMessage)

        ' E11 matches the Late element but only the first 10 are tried.
        Dim errors As clsEntityErrorList = Nothing
        Dim result As clsFileError = Scan(file, errors)
        ' Both Junk lines are excused by E1, which gives it a count of 2, and fileExceptions holds
        ' E1 alone.
        Assert.Equal(1, result.numErrors)
        Assert.Equal("Late", errors.entErrors.Values.Single().invalidlayer)
        Assert.Equal("E1 2 Temporary detour", String.Join(";", result.fileExceptions.Select(Function(x) x.Key & " " & x.Value.numentries & " " & x.Value.description)))
    End Sub

    <Fact>
    Public Sub StandardsLookupGivesRuleCriticalFlagFolderAndActiveLevels()
        Dim root As String = MakeProject(
            Dgn("ROADWAY/sub/dsgnrd01.dgn", "level EOP_dp 102", "level CL_Const_OLD 190", "line level=EOP_dp", "line level=CL_Const_OLD"),
            Dgn("drainage/dsgnrd02.dgn", "line"),
            Dgn("roadway/cs1abc.dgn", "level EOP_dp 102", "line level=EOP_dp"),
            Dgn("roadway/plan5.dgn", "level EOP_dp 102", "line level=EOP_dp"),
            Dgn("roadway/foo.dgn", "line"))
        Dim errors As clsEntityErrorList = Nothing
        Dim show As Func(Of String, String) =
            Function(f)
                ' detailReport is False here, and the same errors variable is overwritten on each
                ' call.
                Dim r As clsFileError = Scan(Path.Combine(root, f), errors, detailReport:=False)
                Return String.Join(" ", r.ruleFilename, r.isCriticalFile, r.isFileInCorrectFolder, r.inValidFilename, r.numErrors & "/" & r.numEntities)
            End Function
        ' A folder in upper case with a subfolder below it still counts as correct. CL_Const_OLD
        ' fails, so 1 of 2 lines is in error, and the file is marked critical.
        Assert.Equal("roadway True True False 1/2", show("ROADWAY/sub/dsgnrd01.dgn"))
        ' The rule comes from the dsgnrd name even under drainage. The folder check fails, and the
        ' counts stay at -1.
        Assert.Equal("roadway False False False -1/-1", show("drainage/dsgnrd02.dgn"))
        Assert.Equal("roadway False True False 0/1", show("roadway/cs1abc.dgn"))
        ' A plan file name picks the plans rule, under which the EOP_dp line fails.
        Assert.Equal("plans False True False 1/1", show("roadway/plan5.dgn"))
        ' A name that matches no rule gives None, an invalid filename, and counts of -1.
        Assert.Equal("None False True True -1/-1", show("roadway/foo.dgn"))
    End Sub

    <Fact>
    Public Sub LegacyScanFailsInactiveLevelsOutsideCells()
        Dim file As String = Path.Combine(MakeProject(Dgn("roadway/dsgnrd01.dgn", "level CL_Const_OLD 190", "level Junk 5",
            "line level=CL_Const_OLD", "line level=Junk", "cellheader level=Junk", "line level=CL_Const_OLD", "end")), "roadway/dsgnrd01.dgn")
        Start(file)
        Dim all As New Dictionary(Of String, clsEntityErrorList)
        Dim result As clsFileError = Nothing
        ' This is the same no-window check as in Scan, but through the legacy ScanTranslationFile.
        Assert.Empty(Watch(Sub() result = KeyinCommands.ScanTranslationFile(file, all, True, False, False, New List(Of String))))
        ' Three entities with one error give 2/3 = 66.7, kept as 66. Junk passes, and CL_Const_OLD
        ' fails only outside the cell.
        Assert.Equal("66 1/3", result.percent & " " & result.numErrors & "/" & result.numEntities)
        Assert.Equal({"msdElementTypeLine CL_Const_OLD"}, Rows(all(file), Function(e) e.objType & " " & e.invalidlayer))
    End Sub

    <Fact>
    Public Sub ReportOrdersFailureCausesBeforeThePassMark()
        Dim root As String = MakeProject(Dgn("roadway/dsgnrd01.dgn", "line"))
        Start(Path.Combine(root, "roadway/dsgnrd01.dgn"))
        Dim make As Func(Of Integer, Integer, String, clsFileError) =
            Function(percent, entities, rule)
                Dim r As New clsFileError
                r.percent = percent
                r.numEntities = entities
                r.numErrors = 1
                r.ruleFilename = rule
                Return r
            End Function
        Dim results As New Dictionary(Of String, clsFileError)
        results("a") = make(0, 0, "None") : results("a").inValidFilename = True : results("a").isFileInCorrectFolder = False
        results("b") = make(0, 0, "roadway") : results("b").inValidFilename = True : results("b").lastSavedBy = "corrupted"
        results("c") = make(0, 0, "roadway") : results("c").isFileInCorrectFolder = False
        results("d") = make(0, 0, "Invalid rule: XY encountered")
        results("e") = make(100, 5, "Invalid rule: XY encountered")
        results("f") = make(89, 10, "roadway")
        results("g") = make(90, 10, "roadway")
        Dim entry As New exceptionEntry
        entry.description = "Temporary detour"
        entry.numentries = 2
        results("g").fileExceptions = New Dictionary(Of String, exceptionEntry) From {{"TempDetour", entry}}

        Dim report As String = Path.Combine(root, "report.txt")
        ' passFailPercentage is shared state, so it is restored in Finally; otherwise other tests
        ' would run against a mark of 90.
        Dim oldMark As Integer = QC.passFailPercentage
        QC.passFailPercentage = 90
        Try
            ' Watch here only answers any modal window with OK; the windows it sees are not
            ' checked.
            Watch(Sub() KeyinCommands.BuildReport(report, results, New Dictionary(Of String, clsEntityErrorList), False))
        Finally
            QC.passFailPercentage = oldMark
        End Try
        Dim lines As String() = File.ReadAllLines(report)
        ' Each block is the status, compliance and rule lines that follow "Filename: " and the
        ' key.
        Dim block As Func(Of String, String) = Function(key) String.Join(" | ", lines.SkipWhile(Function(l) l <> "Filename: " & key).Skip(1).Take(3))
        ' Entry a has both a bad name and the wrong folder, and the filename cause is the one
        ' reported.
        Assert.Equal("QC Status: Failed (Invalid Filename) | Compliance: 0% | Rule: N/A (Invalid Filename)", block("a"))
        ' Entry b also has a bad name, but "corrupted" in lastSavedBy takes precedence over it.
        Assert.Equal("QC Status: Failed (file is either corrupt or access denied) | Compliance: 0% | Rule: roadway", block("b"))
        Assert.Equal("QC Status: Failed (file not located in correct discipline folder) | Compliance: 0% | Rule: roadway", block("c"))
        ' With zero entities, the no-graphics pass comes before the invalid-rule check, and
        ' compliance shows 100 even though percent is 0.
        Assert.Equal("QC Status: Passed (>=90): ** No Graphical Elements Found **) | Compliance: 100% | Rule: Invalid rule: XY encountered", block("d"))
        ' With entities present, an invalid rule fails at 0% whatever percent says, and the rule
        ' name is taken from the message in lower case.
        Assert.Equal("QC Status: Failed (Invalid Rule) | Compliance: 0% | Rule: xy (Invalid Rule)", block("e"))
        Assert.Equal("QC Status: Failed (<90%) | Compliance: 89% (1 error(s) out of 10 entities checked) | Rule: roadway", block("f"))
        ' A percent of 90 equals the mark and passes, while 89 fails.
        Assert.Equal("QC Status: Passed QC (>=90%) | Compliance: 90%  (1 error(s) out of 10 entities checked) | Rule: roadway", block("g"))
        Assert.Contains("Exception: TempDetour (2) Temporary detour", lines)
    End Sub

End Class
