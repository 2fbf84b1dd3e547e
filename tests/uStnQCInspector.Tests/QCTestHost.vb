Imports System.Reflection
Imports System.Threading
Imports Bentley.MstnPlatformNET.InteropServices
Imports QC = uStnQCInspector.uStnQCInspector

''' <summary>
''' Joins the add-in as the host does (the host stand-in's LoadAddIn, key-ins through its RunKeyin),
''' makes small projects of stand-in design files, and watches the windows a key-in opens.
''' </summary>
Public Module QCTestHost

    Public ReadOnly RepoRoot As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(QCTestHost).Assembly.Location), "..", "..", "..", "..", ".."))
    Public ReadOnly StandardsFolder As String = Path.Combine(RepoRoot, "src", "standardsData") & "/"
    Private addInLoaded As Boolean

    ''' <summary>
    ''' Makes designFile the active design file with the file-change check off, and loads the add-in
    ''' once with the shipped standards. Results show for a second.
    ''' </summary>
    Public Sub Start(ByVal designFile As String)
        Environment.SetEnvironmentVariable("PELTELIN_CE_STANDARDS", StandardsFolder)
        QC.suppressFileCloseCheck = True
        Utilities.ComApp.OpenDesignFile(designFile, False)
        If Not addInLoaded Then
            LoadAddIn()
            addInLoaded = True
        End If
        QC.suppressFileCloseCheck = True
        QC.CloseDialogTime = 1
    End Sub

    Public Sub LoadAddIn()
        Host.LoadAddIn(GetType(KeyinCommands).Assembly.Location)
    End Sub

    ''' <summary>
    ''' A new project folder: _meta_info, and each file given as its path under the project
    ''' followed by its lines (design files in the host stand-in's text format).
    ''' </summary>
    Public Function MakeProject(ByVal ParamArray files()() As String) As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "qc-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(Path.Combine(root, "_meta_info"))
        For Each f As String() In files
            Dim full As String = Path.Combine(root, f(0))
            Directory.CreateDirectory(Path.GetDirectoryName(full))
            File.WriteAllLines(full, f.Skip(1).ToArray())
        Next
        Return root
    End Function

    ''' <summary>A design file entry for MakeProject.</summary>
    Public Function Dgn(ByVal relativePath As String, ByVal ParamArray lines() As String) As String()
        Return New String() {relativePath}.Concat(lines).ToArray()
    End Function

    ''' <summary>
    ''' Runs action while a background watcher records every window that appears (its title, then
    ''' its message or labels) and answers each modal one with the next of answers (OK when they run
    ''' out). Modeless windows are left open.
    ''' </summary>
    Public Function Watch(ByVal action As Action, ByVal ParamArray answers() As Action(Of Form)) As List(Of String)
        Dim seen As New List(Of String)
        Dim pending As New Queue(Of Action(Of Form))(answers)
        Dim shown As New HashSet(Of Form)
        Dim poll As TimerCallback =
            Sub(state)
                SyncLock seen
                    Try
                        Dim open As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.IsHandleCreated).ToList()
                        shown.RemoveWhere(Function(f) Not open.Contains(f))
                        For Each f As Form In open.Where(Function(x) shown.Add(x))
                            seen.Add(Describe(f))
                            If f.Modal Then
                                Dim answer As Action(Of Form) = If(pending.Count > 0, pending.Dequeue(), Sub(x) x.DialogResult = DialogResult.OK)
                                f.BeginInvoke(answer, f)
                            End If
                        Next
                    Catch ex As InvalidOperationException
                    End Try
                End SyncLock
            End Sub
        Using watcher As New Threading.Timer(poll, Nothing, 50, 50)
            action()
        End Using
        SyncLock seen
            Return seen
        End SyncLock
    End Function

    ''' <summary>A window's title and text: a message box's message, else its labels.</summary>
    Private Function Describe(ByVal f As Form) As String
        Dim message As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If message IsNot Nothing Then
            Return f.Text & ": " & CStr(message.GetValue(f))
        End If
        Return f.Text & ": " & String.Join(" | ", AllControls(f).OfType(Of Label)().Select(Function(l) l.Text))
    End Function

    Private Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) New Control() {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>Answers a dialog with the given result, as its button would.</summary>
    Public Function Press(ByVal result As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = result
    End Function

    ''' <summary>The open windows of type T; closing them is the caller's part.</summary>
    Public Function OpenWindows(Of T As Form)() As List(Of T)
        Return Application.OpenForms.OfType(Of T)().ToList()
    End Function

    ''' <summary>Closes every window the add-in left open.</summary>
    Public Sub CloseWindows()
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Close()
        Next
    End Sub

End Module
