' A stand-in for the MicroStation host (not the real API), written from the add-in's calls:
' DGN itself is not read; a design file is the text format described in shared/HOST.md.

Imports System.IO

Namespace Bentley.Interop.MicroStationDGN

    Friend Module DesignFileReader

        ''' <summary>
        ''' Reads a design file: version, savedby and level lines first, then the models and
        ''' their elements in file order. IDs count up from 1 in file order.
        ''' </summary>
        Friend Function Read(ByVal fileName As String) As DesignFile
            Dim dgn As New DesignFile(System.IO.Path.GetFullPath(fileName))
            Dim lines As New List(Of String())
            For Each text As String In File.ReadAllLines(fileName)
                text = text.Trim()
                If text <> "" AndAlso Not text.StartsWith("#") Then
                    lines.Add(text.Split(New Char() {" "c, vbTab(0)}, StringSplitOptions.RemoveEmptyEntries))
                End If
            Next

            ' The file's header and level table, so element lines can name any level.
            dgn.Levels.List.Add(New Level("Default", 0))
            For Each words As String() In lines
                Select Case words(0).ToLower()
                    Case "version"
                        dgn.FormatMajorVersion = CInt(words(1))
                        dgn.FormatMinorVersion = CInt(words(2))
                    Case "savedby"
                        dgn.LastSavedBy = String.Join(" ", words.Skip(1))
                    Case "level"
                        If dgn.Levels.Find(words(1)) Is Nothing Then
                            dgn.Levels.List.Add(New Level(words(1), CInt(words(2))))
                        End If
                End Select
            Next

            Dim model As ModelReference = Nothing
            Dim openCells As New Stack(Of CellElement)
            Dim nextId As Integer = 1
            For Each words As String() In lines
                Select Case words(0).ToLower()
                    Case "version", "savedby", "level"
                    Case "model", "attachment"
                        model = New ModelReference(String.Join(" ", words.Skip(1)), words(0).ToLower() = "attachment", dgn)
                        dgn.Models.List.Add(model)
                        openCells.Clear()
                    Case "end"
                        openCells.Pop()
                    Case Else
                        Dim element As Element = ReadElement(words, nextId, dgn)
                        ' Each read numbers elements afresh from this counter, whereas
                        ' MicroStation keeps each element's ID stored in the DGN file itself.
                        nextId += 1
                        If openCells.Count > 0 Then
                            openCells.Peek().SubElements.Add(element)
                        Else
                            ' Elements before any model line belong to a model named Default.
                            If model Is Nothing Then
                                model = New ModelReference("Default", False, dgn)
                                dgn.Models.List.Add(model)
                            End If
                            model.Elements.Add(element)
                        End If
                        If TypeOf element Is CellElement Then
                            openCells.Push(DirectCast(element, CellElement))
                        End If
                End Select
            Next
            If dgn.Models.List.Count = 0 Then
                dgn.Models.List.Add(New ModelReference("Default", False, dgn))
            End If
            Return dgn
        End Function

        ''' <summary>An element line: its type, then key=value words and hidden.</summary>
        Private Function ReadElement(ByVal words As String(), ByVal id As Integer, ByVal dgn As DesignFile) As Element
            Dim type As MsdElementType
            If Not [Enum].TryParse("msdElementType" & words(0), True, type) Then
                Throw New FormatException("Unknown element type in design file: " & words(0))
            End If
            Dim element As Element
            If type = MsdElementType.msdElementTypeCellHeader OrElse type = MsdElementType.msdElementTypeSharedCell Then
                element = New CellElement(type, id)
            Else
                element = New Element(type, id)
            End If
            element.Level = dgn.Levels.Find("Default")

            For Each word As String In words.Skip(1)
                If word.ToLower() = "hidden" Then
                    element.Hidden = True
                    Continue For
                End If
                Dim eq As Integer = word.IndexOf("="c)
                Dim key As String = If(eq < 0, word, word.Substring(0, eq)).ToLower()
                Dim value As String = If(eq < 0, "", word.Substring(eq + 1))
                Select Case key
                    Case "level"
                        element.Level = dgn.Levels.Find(value)
                    Case "color"
                        element.Color = CInt(value)
                    Case "weight"
                        element.LineWeight = CInt(value)
                    Case "style"
                        element.LineStyle = New LineStyle(value)
                    Case "feature"
                        element.FeatureName = value
                    Case "definition"
                        element.FeatureDefinition = value
                    Case Else
                        Throw New FormatException("Unknown word in design file: " & word)
                End Select
            Next
            Return element
        End Function

    End Module

End Namespace
