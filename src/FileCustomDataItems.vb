Imports Bentley.Interop.MicroStationDGN

Namespace FileCustomDataItems

    ''' <summary>
    ''' The result of scanning one design file: the flags, counts and file facts the grids and the
    ''' reports read. Strings start as "" because the report calls ToLower on them.
    ''' </summary>
    Public Class clsFileError
        Public inValidFilename As Boolean = False
        ''' <summary>
        ''' True unless a summary scan finds the file outside its discipline folder.
        ''' </summary>
        Public isFileInCorrectFolder As Boolean = True
        Public isFileInCorrectFolderDetail As Boolean = False
        Public isCriticalFile As Boolean = False
        Public inValidLayersPresent As Boolean = False
        Public percent As Integer = 0
        Public numEntities As Integer = 0
        Public numErrors As Integer = 0
        Public lastSavedBy As String = ""
        Public lastModifiedDate As String = ""
        Public ruleFilename As String = ""
        Public fileHash As String = ""
        ''' <summary>
        ''' Named exceptions met in the file, keyed by exception name. Nothing until a scan sets it.
        ''' </summary>
        Public fileExceptions As Dictionary(Of String, exceptionEntry)
    End Class

    ''' <summary>
    ''' One file's element errors keyed by element ID, in the order they were added.
    ''' </summary>
    Public Class clsEntityErrorList
        Public entErrors As New Dictionary(Of DLong, clsEntityError)
    End Class

    ''' <summary>
    ''' One element's error details. Strings start as "" because the grid calls Replace on them.
    ''' </summary>
    Public Class clsEntityError
        Public model As String = ""
        Public objType As String = ""
        Public invalidlayer As String = ""
        Public invalidColor As String = ""
        Public invalidWeight As String = ""
        Public invalidLineType As String = ""
        Public featureName As String = ""
        Public featureDefinition As String = ""
        Public isCellSubElement As Boolean = False
    End Class

    ''' <summary>
    ''' One named exception read from a rule's exception csv: an element on this level with this
    ''' color, weight and line style is not counted as an error.
    ''' </summary>
    Public Class ruleExceptions
        Public name As String
        Public description As String
        Public level As String
        Public color As String
        Public weight As String
        Public linestyle As String
    End Class

    ''' <summary>
    ''' How often one named exception occurred in a file, for the report. A value type: callers
    ''' write it back into the dictionary after changing it.
    ''' </summary>
    Public Structure exceptionEntry
        Public description As String
        Public numentries As Integer
        Public numentriesString As String
    End Structure

End Namespace
