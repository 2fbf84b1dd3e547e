' A stand-in for the MicroStation host (not the real API), written from the add-in's calls:
' the host's part of the start. ustation.exe <design file> <add-in dll> opens the design file,
' loads the add-in and runs key-ins read from standard input, one a line.

Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports System.Xml
Imports Bentley.MstnPlatformNET
Imports Bentley.MstnPlatformNET.InteropServices

Public Module Host

    ''' <summary>The key-in table of the loaded add-ins: Keyin -> Function (Type.Method).</summary>
    Public ReadOnly Keyins As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>The add-in assemblies, searched for each Function's type.</summary>
    Private ReadOnly addInAssemblies As New List(Of Assembly)

    ''' <summary>A hidden control made on the UI thread; key-ins run through its Invoke.</summary>
    Private uiInvoker As Control

    <STAThread>
    Public Sub Main(ByVal args() As String)
        Console.SetOut(New StreamWriter(Console.OpenStandardOutput()) With {.AutoFlush = True})
        If args.Length < 2 Then
            Console.WriteLine("usage: ustation.exe <design file> <add-in dll>")
            Return
        End If
        Utilities.ComApp.OpenDesignFile(args(0), False)
        LoadAddIn(args(1))

        uiInvoker = New Control()
        Dim handle As IntPtr = uiInvoker.Handle
        Dim reader As New Thread(AddressOf ReadKeyins)
        reader.IsBackground = True
        reader.Start()
        System.Windows.Forms.Application.Run()
    End Sub

    ''' <summary>
    ''' Loads the add-in as the host's mdl load does: creates the class marked AddInAttribute,
    ''' calls its Run and adds the key-ins of its embedded commands.xml to the table.
    ''' </summary>
    Public Function LoadAddIn(ByVal dllPath As String) As AddIn
        Dim asm As Assembly = Assembly.LoadFrom(dllPath)
        addInAssemblies.Add(asm)
        Dim addInType As Type = asm.GetTypes().First(Function(t) t.IsDefined(GetType(AddInAttribute), False))
        Dim loaded As AddIn = DirectCast(Activator.CreateInstance(addInType, New Object() {IntPtr.Zero}), AddIn)
        loaded.CallRun(New String() {})

        For Each res As String In asm.GetManifestResourceNames()
            If res.EndsWith("commands.xml", StringComparison.OrdinalIgnoreCase) Then
                Dim doc As New XmlDocument()
                Using s As Stream = asm.GetManifestResourceStream(res)
                    doc.Load(s)
                End Using
                For Each node As XmlElement In doc.GetElementsByTagName("*")
                    If node.LocalName = "KeyinHandler" Then
                        Keyins(node.GetAttribute("Keyin")) = node.GetAttribute("Function")
                    End If
                Next
            End If
        Next
        Return loaded
    End Function

    ''' <summary>
    ''' Runs one key-in: rd=&lt;file&gt; opens a design file, exit quits, anything else calls the
    ''' Function of the longest matching Keyin with the rest of the line. Returns False for an
    ''' unknown key-in. An exception leaving the key-in is printed.
    ''' </summary>
    Public Function RunKeyin(ByVal line As String) As Boolean
        line = line.Trim()
        Try
            If line.StartsWith("rd=", StringComparison.OrdinalIgnoreCase) Then
                Utilities.ComApp.OpenDesignFile(line.Substring(3).Trim(), False)
                Return True
            End If
            If line.Equals("exit", StringComparison.OrdinalIgnoreCase) Then
                Utilities.ComApp.Quit()
                Return True
            End If

            Dim keyin As String = Keyins.Keys _
                .Where(Function(k) line.StartsWith(k, StringComparison.OrdinalIgnoreCase) AndAlso
                                   (line.Length = k.Length OrElse Char.IsWhiteSpace(line(k.Length)))) _
                .OrderByDescending(Function(k) k.Length).FirstOrDefault()
            If keyin Is Nothing Then
                WriteMessage("Unknown key-in: " & line)
                Return False
            End If

            Dim func As String = Keyins(keyin)
            Dim dot As Integer = func.LastIndexOf("."c)
            Dim handlerType As Type = addInAssemblies.Select(Function(a) a.GetType(func.Substring(0, dot))).First(Function(t) t IsNot Nothing)
            Dim handler As MethodInfo = handlerType.GetMethods(BindingFlags.Public Or BindingFlags.Static).First(
                Function(m) m.Name = func.Substring(dot + 1) AndAlso m.GetParameters().Length = 1 AndAlso
                            m.GetParameters()(0).ParameterType Is GetType(String))
            handler.Invoke(Nothing, New Object() {line.Substring(keyin.Length).Trim()})
        Catch ex As Exception
            If TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing Then
                ex = ex.InnerException
            End If
            WriteMessage("Key-in " & line & " failed: " & ex.GetType().FullName & ": " & ex.Message)
        End Try
        Return True
    End Function

    ''' <summary>Prints a host message as one line to standard output.</summary>
    Public Sub WriteMessage(ByVal message As String)
        Console.WriteLine(message.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " "))
    End Sub

    ''' <summary>
    ''' Reads standard input on a background thread and runs each line on the UI thread, waiting
    ''' for it to finish (modal dialogs included) before reading the next. End of input quits.
    ''' </summary>
    Private Sub ReadKeyins()
        Dim line As String = Console.ReadLine()
        While line IsNot Nothing
            uiInvoker.Invoke(New Func(Of String, Boolean)(AddressOf RunKeyin), line)
            line = Console.ReadLine()
        End While
        uiInvoker.Invoke(New MethodInvoker(AddressOf Utilities.ComApp.Quit))
    End Sub

End Module
