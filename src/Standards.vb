Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq

' The CADD standards: which rule a design file name belongs to (CADDStandardsLookup.xml) and the
' levels each rule allows (CADDStandards.xml). Both files are read once, on first use, from the
' folder where the add-in's constructor finds them.
Namespace Global.PELTELIN.CADD.Standards

    Namespace Domain

        ''' <summary>
        ''' A standard level by name. Inactive marks a legacy level that QC LEGACY reports.
        ''' </summary>
        Public Class LevelData
            Public Property LevelName As String
            Public Property Inactive As Boolean
        End Class

        ''' <summary>
        ''' A standard level of a rule with its number and the attributes that must be ByLevel. A
        ''' level with any of the three flags set is a critical level.
        ''' </summary>
        Public Class ConnectLevelData
            Inherits LevelData
            ''' <summary>
            ''' Kept as text, e.g. "101"; the scan compares it with element level numbers.
            ''' </summary>
            Public Property LevelNumber As String
            Public Property IsByLevelColor As Boolean
            Public Property IsByLevelWeight As Boolean
            Public Property IsByLevelLineStyle As Boolean
        End Class

    End Namespace

    ''' <summary>
    ''' One File entry of CADDStandardsLookup.xml.
    ''' </summary>
    Friend Class LookupEntry
        ''' <summary>
        ''' A VB Like pattern for the file name without its extension, e.g. dsgnrd## or plan*.
        ''' </summary>
        Public Mask As String
        Public Rule As String
        ''' <summary>
        ''' The discipline folder the file must lie in, e.g. roadway.
        ''' </summary>
        Public Folder As String
        Public Critical As Boolean
    End Class

    ''' <summary>
    ''' Holds the two standards files once read.
    ''' </summary>
    Friend NotInheritable Class StandardsData

        Private Shared s_lookup As List(Of LookupEntry)
        ''' <summary>
        ''' Rule name (any case) to its levels in file order.
        ''' </summary>
        Private Shared s_rules As Dictionary(Of String, List(Of Domain.ConnectLevelData))

        Private Sub New()
        End Sub

        Friend Shared ReadOnly Property Lookup As List(Of LookupEntry)
            Get
                Load()
                Return s_lookup
            End Get
        End Property

        Friend Shared ReadOnly Property Rules As Dictionary(Of String, List(Of Domain.ConnectLevelData))
            Get
                Load()
                Return s_rules
            End Get
        End Property

        ''' <summary>
        ''' The path of a standards file: in standardsData beside the install when both files are
        ''' there (computed as the add-in's constructor does), else in the folder named by
        ''' PELTELIN_CE_STANDARDS, with or without a trailing separator.
        ''' </summary>
        Friend Shared Function StandardsFile(ByVal name As String) As String
            Dim loc As String = Assembly.GetExecutingAssembly().Location
            Dim installFolder As String = loc.ToLower.Replace("apps\ustnqcinspector\connectqcinspector.dll", String.Empty) & "standardsData\"
            If File.Exists(installFolder & "CADDStandards.xml") AndAlso File.Exists(installFolder & "CADDStandardsLookup.xml") Then
                Return installFolder & name
            End If
            Dim sFolder As String = System.Environment.GetEnvironmentVariable("PELTELIN_CE_STANDARDS")
            If sFolder.EndsWith("\") Or sFolder.EndsWith("/") Then
                Return sFolder & name
            End If
            Return Path.Combine(sFolder, name)
        End Function

        ''' <summary>
        ''' True when the attribute holds "true" in any case; a missing attribute is False.
        ''' </summary>
        Private Shared Function Flag(ByVal el As XElement, ByVal name As String) As Boolean
            Return String.Equals(CStr(el.Attribute(name)), "true", StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Sub Load()
            If s_lookup IsNot Nothing Then
                Return
            End If

            Dim rules As New Dictionary(Of String, List(Of Domain.ConnectLevelData))(StringComparer.OrdinalIgnoreCase)
            Dim standards As XDocument = XDocument.Load(StandardsFile("CADDStandards.xml"))
            For Each r As XElement In standards.Root.Elements("Rule")
                Dim levels As New List(Of Domain.ConnectLevelData)
                For Each l As XElement In r.Elements("Level")
                    Dim lvl As New Domain.ConnectLevelData
                    lvl.LevelName = CStr(l.Attribute("Name"))
                    lvl.LevelNumber = CStr(l.Attribute("Number"))
                    lvl.IsByLevelColor = Flag(l, "ByLevelColor")
                    lvl.IsByLevelWeight = Flag(l, "ByLevelWeight")
                    lvl.IsByLevelLineStyle = Flag(l, "ByLevelStyle")
                    lvl.Inactive = Flag(l, "Inactive")
                    levels.Add(lvl)
                Next
                rules(CStr(r.Attribute("Name"))) = levels
            Next

            Dim lookup As New List(Of LookupEntry)
            Dim lookupDoc As XDocument = XDocument.Load(StandardsFile("CADDStandardsLookup.xml"))
            For Each f As XElement In lookupDoc.Root.Elements("File")
                Dim entry As New LookupEntry
                entry.Mask = CStr(f.Attribute("Mask"))
                entry.Rule = CStr(f.Attribute("Rule"))
                entry.Folder = CStr(f.Attribute("Folder"))
                entry.Critical = Flag(f, "Critical")
                lookup.Add(entry)
            Next

            s_rules = rules
            s_lookup = lookup
        End Sub

    End Class

    ''' <summary>
    ''' File name rules from CADDStandardsLookup.xml. A name is matched without its folder and
    ''' extension, case-insensitively, against each entry's Mask with VB Like; the first entry that
    ''' matches, or whose Mask equals the argument, wins.
    ''' </summary>
    Public NotInheritable Class Files

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The lookup entry for a file name, path or mask, or Nothing. Example: "C:\p\dsgnrd01.dgn"
        ''' and "dsgnrd##" both give the dsgnrd## entry.
        ''' </summary>
        Friend Shared Function FindEntry(ByVal nameOrMask As String) As LookupEntry
            Dim parts As String() = nameOrMask.Split(New Char() {"\"c, "/"c})
            Dim name As String = parts(parts.Length - 1).ToLower()
            If name.Contains(".") Then
                name = name.Substring(0, name.LastIndexOf("."))
            End If
            For Each entry As LookupEntry In StandardsData.Lookup
                Dim mask As String = entry.Mask.ToLower()
                If name = mask OrElse name Like mask Then
                    Return entry
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' The Mask that matches the file's name, e.g. dsgnrd01.dgn gives dsgnrd##; "" when none.
        ''' </summary>
        Public Shared Function GetFileMask(ByVal fileName As String) As String
            Dim entry As LookupEntry = FindEntry(fileName)
            If entry Is Nothing Then
                Return ""
            End If
            Return entry.Mask
        End Function

        ''' <summary>
        ''' The Rule for a file name or a mask; "" when no entry matches.
        ''' </summary>
        Public Shared Function GetRuleName(ByVal nameOrMask As String) As String
            Dim entry As LookupEntry = FindEntry(nameOrMask)
            If entry Is Nothing Then
                Return ""
            End If
            Return entry.Rule
        End Function

        ''' <summary>
        ''' The Critical flag of the entry for a mask (or file name); False when none.
        ''' </summary>
        Public Shared Function IsCriticalFile(ByVal mask As String) As Boolean
            Dim entry As LookupEntry = FindEntry(mask)
            Return entry IsNot Nothing AndAlso entry.Critical
        End Function

        ''' <summary>
        ''' True when one of the folders of the path (split on \ and /) is the discipline Folder of
        ''' the entry matching the path's file name, in any case. Example: ...\roadway\dsgnrd01.dgn
        ''' is True for a dsgnrd## entry with Folder roadway. False when no entry matches.
        ''' </summary>
        Public Shared Function IsFileInCorrectDirectory(ByVal path As String) As Boolean
            Dim parts As String() = path.Split(New Char() {"\"c, "/"c})
            Dim entry As LookupEntry = FindEntry(parts(parts.Length - 1))
            If entry Is Nothing Then
                Return False
            End If
            For i As Integer = 0 To parts.Length - 2
                If String.Equals(parts(i), entry.Folder, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
            Return False
        End Function

    End Class

    ''' <summary>
    ''' Level lookups in CADDStandards.xml.
    ''' </summary>
    Public NotInheritable Class Levels

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A new list of the levels of the rule the file name maps to, leaving out Inactive levels
        ''' when activeOnly is True; empty when the name maps to no rule.
        ''' </summary>
        Public Shared Function GetConnectLevelsByFileName(ByVal fileName As String, ByVal activeOnly As Boolean) As List(Of Domain.ConnectLevelData)
            Dim result As New List(Of Domain.ConnectLevelData)
            Dim rule As String = Files.GetRuleName(fileName)
            Dim levels As List(Of Domain.ConnectLevelData) = Nothing
            If rule <> "" AndAlso StandardsData.Rules.TryGetValue(rule, levels) Then
                For Each lvl As Domain.ConnectLevelData In levels
                    If Not (activeOnly AndAlso lvl.Inactive) Then
                        result.Add(lvl)
                    End If
                Next
            End If
            Return result
        End Function

        ''' <summary>
        ''' The first standard level of any rule with this name (any case); else a LevelData with
        ''' that name and Inactive False.
        ''' </summary>
        Public Shared Function GetLevel(ByVal levelName As String) As Domain.LevelData
            For Each levels As List(Of Domain.ConnectLevelData) In StandardsData.Rules.Values
                For Each lvl As Domain.ConnectLevelData In levels
                    If String.Equals(lvl.LevelName, levelName, StringComparison.OrdinalIgnoreCase) Then
                        Return lvl
                    End If
                Next
            Next
            Dim notStandard As New Domain.LevelData
            notStandard.LevelName = levelName
            notStandard.Inactive = False
            Return notStandard
        End Function

    End Class

End Namespace

Namespace Global.PELTELIN.CADD.Common

    Public NotInheritable Class Utilities

        Private Sub New()
        End Sub

        ''' <summary>
        ''' The file's SHA-1 in the grouped, upper-case form of KeyinCommands.CalcHash ("0" for a
        ''' missing file).
        ''' </summary>
        Public Shared Function GetFormattedSHA1HashCode(ByVal filename As String) As String
            Return Global.uStnQCInspector.KeyinCommands.CalcHash(filename)
        End Function

    End Class

End Namespace
