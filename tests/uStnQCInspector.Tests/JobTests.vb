Imports Bentley.MstnPlatformNET.InteropServices
Imports QC = uStnQCInspector.uStnQCInspector

''' <summary>
''' One test a job, through the key-ins as the host runs them.
''' </summary>
<Collection("host")>
Public Class JobTests

    Private Shared ReadOnly Failing As String() = {"level CL_Const_dp 101", "level EOP_dp 102", "level Sketch 50", "model Design",
        "line level=CL_Const_dp color=3", "line level=EOP_dp", "line level=EOP_dp", "shape level=Sketch"}

    <Fact>
    Public Sub QuickShowsTheGridOfAFailingFileAndTheMessageOfACleanOne()
        Dim root As String = MakeProject(Dgn("roadway/dsgnrd01.dgn", Failing), Dgn("roadway/dsgnrd02.dgn", "level EOP_dp 102", "line level=EOP_dp"))
        Start(Path.Combine(root, "roadway/dsgnrd01.dgn"))
        Try
            Host.RunKeyin("QC QUICK")
            Dim grid As frmDataGridView = OpenWindows(Of frmDataGridView)().Single()
            Assert.Equal("QC Status: Failed (<90%)", grid.lblCritical.Text)
            Assert.Equal("Rule: roadway", grid.LabelRulename.Text)
            Assert.StartsWith("QC Compliance: 50%   (2 error(s) out of 4 elements checked)", grid.lblStatus.Text)
            Assert.Equal(2, grid.DataGridView1.Rows.Count)
            Assert.Equal("3", grid.DataGridView1.Rows(0).Cells(3).Value)
            Assert.Equal("Sketch", grid.DataGridView1.Rows(1).Cells(2).Value)
            Assert.Equal("04", grid.DataGridView1.Rows(1).Cells(6).Value)
        Finally
            CloseWindows()
        End Try

        Host.RunKeyin("rd=" & Path.Combine(root, "roadway/dsgnrd02.dgn"))
        Dim seen As List(Of String) = Watch(Sub() Host.RunKeyin("QC QUICK"))
        Assert.Contains(seen, Function(s) s.Contains("Compliance: 100%") AndAlso s.Contains("Number of Elements Scanned: 1"))
        Assert.Empty(OpenWindows(Of frmDataGridView)())
    End Sub

    <Fact>
    Public Sub VersionShowsTheAddInVersion()
        Start(Path.Combine(MakeProject(Dgn("roadway/dsgnrd01.dgn", "version 8 11")), "roadway/dsgnrd01.dgn"))
        Dim seen As List(Of String) = Watch(Sub() Host.RunKeyin("QC VERSION"))
        Assert.Matches("^QCInspector: QCInspector Suite version: \d+\.\d+\.\d+\.\d+\nCopyright PELTELIN 2020", seen.Single())
        seen = Watch(Sub() Host.RunKeyin("QC FILEVERSION"))
        Assert.Equal(": Dgn version: 8:11 (Select Series)", seen.Single())
    End Sub

End Class
