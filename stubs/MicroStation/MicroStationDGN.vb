' A stand-in for the MicroStation host (not the real API), written from the add-in's calls:
' the application object, design files, models, levels and elements the add-in reads.

Imports Bentley.MstnPlatformNET

Namespace Bentley.Interop.MicroStationDGN

    Public Enum MsdElementType
        msdElementTypeCellHeader = 2
        msdElementTypeLine = 3
        msdElementTypeLineString = 4
        msdElementTypeShape = 6
        msdElementTypeTextNode = 7
        msdElementTypeDesignFileHeader = 9
        msdElementTypeCurve = 11
        msdElementTypeComplexString = 12
        msdElementTypeConic = 13
        msdElementTypeComplexShape = 14
        msdElementTypeEllipse = 15
        msdElementTypeArc = 16
        msdElementTypeText = 17
        msdElementTypeSurface = 18
        msdElementTypeSolid = 19
        msdElementTypePointString = 22
        msdElementTypeCone = 23
        msdElementTypeBsplineSurface = 24
        msdElementTypeBsplineBoundary = 25
        msdElementTypeBsplineCurve = 27
        msdElementTypeDimension = 33
        msdElementTypeSharedCellDefinition = 34
        msdElementTypeSharedCell = 35
        msdElementTypeMultiLine = 36
        msdElementTypeTag = 37
        msdElementTypeMicroStation = 66
        msdElementTypeRasterHeader = 87
        msdElementTypeTableEntry = 95
        msdElementTypeMeshHeader = 105
    End Enum

    Public Enum MsdStatusBarArea
        msdStatusBarAreaLeft
    End Enum

    ''' <summary>
    ''' The host's application object: the active design file and model, and the services the
    ''' add-in calls.
    ''' </summary>
    Public Class Application
        Private m_activeDesignFile As DesignFile
        Private ReadOnly m_commandState As New CommandState
        Private ReadOnly m_workspace As New Workspace
        Private ReadOnly m_messageCenter As New MessageCenter

        Friend Sub New()
        End Sub

        Public ReadOnly Property ActiveDesignFile As DesignFile
            Get
                Return m_activeDesignFile
            End Get
        End Property

        Public Property ActiveModelReference As ModelReference
            Get
                Return m_activeModelReference
            End Get
            Friend Set(ByVal value As ModelReference)
                m_activeModelReference = value
            End Set
        End Property
        Private m_activeModelReference As ModelReference

        ''' <summary>
        ''' Reads the design file and makes it the active one and its first model the active
        ''' model, raising NewDesignFileEvent Before (the old file still active) and After on
        ''' every loaded add-in.
        ''' </summary>
        Public Function OpenDesignFile(ByVal fileName As String, ByVal [readOnly] As Boolean) As DesignFile
            ' The readOnly argument is ignored in this stub, whereas MicroStation opens the file
            ' read-only when it is True.
            Dim newFile As DesignFile = DesignFileReader.Read(fileName)
            For Each a As AddIn In AddIn.Loaded
                a.RaiseNewDesignFile(AddIn.NewDesignFileEventArgs.When.Before)
            Next
            m_activeDesignFile = newFile
            m_activeModelReference = newFile.Models.FirstModel()
            For Each a As AddIn In AddIn.Loaded
                a.RaiseNewDesignFile(AddIn.NewDesignFileEventArgs.When.After)
            Next
            Return newFile
        End Function

        ''' <summary>Reads a design file without making it active and without events.</summary>
        Public Function OpenDesignFileForProgram(ByVal fileName As String, ByVal [readOnly] As Boolean) As DesignFile
            ' readOnly is ignored here too, so a file opened for a program is never marked
            ' read-only.
            Return DesignFileReader.Read(fileName)
        End Function

        Public ReadOnly Property CommandState As CommandState
            Get
                Return m_commandState
            End Get
        End Property

        Public ReadOnly Property ActiveWorkspace As Workspace
            Get
                Return m_workspace
            End Get
        End Property

        Public ReadOnly Property MessageCenter As MessageCenter
            Get
                Return m_messageCenter
            End Get
        End Property

        ''' <summary>Ends the host's message loop.</summary>
        Public Sub Quit()
            System.Windows.Forms.Application.Exit()
        End Sub

        Public Sub ShowTempMessage(ByVal area As MsdStatusBarArea, ByVal message As String)
            ' The status bar area is ignored and the text is printed, where MicroStation shows it
            ' in the chosen area of its status bar.
            Host.WriteMessage(message)
        End Sub

        Public Function CreatePropertyHandler(ByVal element As Element) As PropertyHandler
            Return New PropertyHandler(element)
        End Function

        Public Function ByLevelLineStyle() As LineStyle
            Return New LineStyle("Style_ByLevel")
        End Function
    End Class

    Public Class CommandState
        ''' <summary>
        ''' The body is empty in this stub, so nothing is recomputed, unlike MicroStation, which
        ''' updates element dependencies here.
        ''' </summary>
        Public Sub UpdateElementDependencyState()
        End Sub
    End Class

    Public Class Workspace
        ''' <summary>The environment variable of that name; throws when it is not set.</summary>
        Public Function ConfigurationVariableValue(ByVal name As String, ByVal expand As Boolean) As String
            ' The stub reads a process environment variable rather than a MicroStation
            ' configuration variable and ignores expand, which in MicroStation decides whether
            ' references inside the value are expanded.
            Dim value As String = Environment.GetEnvironmentVariable(name)
            If value Is Nothing Then
                Throw New ArgumentException("Configuration variable not defined: " & name)
            End If
            Return value
        End Function
    End Class

    Public Class MessageCenter
        Private m_statusMessage As String = ""

        ''' <summary>Setting it prints the message.</summary>
        Public Property StatusMessage As String
            Get
                Return m_statusMessage
            End Get
            Set(ByVal value As String)
                m_statusMessage = value
                Host.WriteMessage(value)
            End Set
        End Property
    End Class

    Public Class DesignFile
        Private ReadOnly m_fullName As String
        Private ReadOnly m_models As New Models
        Private ReadOnly m_levels As New Levels

        Friend Sub New(ByVal fullName As String)
            m_fullName = fullName
        End Sub

        Public ReadOnly Property FullName As String
            Get
                Return m_fullName
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return System.IO.Path.GetFileName(m_fullName)
            End Get
        End Property

        ''' <summary>The folder of the file.</summary>
        Public ReadOnly Property Path As String
            Get
                Return System.IO.Path.GetDirectoryName(m_fullName)
            End Get
        End Property

        Public Property FormatMajorVersion As Integer = 8
        Public Property FormatMinorVersion As Integer = 2
        Public Property LastSavedBy As String = ""

        Public ReadOnly Property Models As Models
            Get
                Return m_models
            End Get
        End Property

        Public ReadOnly Property Levels As Levels
            Get
                Return m_levels
            End Get
        End Property

        ''' <summary>
        ''' The body is empty in this stub, unlike MicroStation, which closes the design file here.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class

    Public Class Models
        Friend ReadOnly List As New List(Of ModelReference)

        ''' <summary>The model of that name (case-insensitive), or Nothing.</summary>
        Public Function Item(ByVal name As String) As ModelReference
            Return List.FirstOrDefault(Function(m) String.Equals(m.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ModelReference)
            Return List.GetEnumerator()
        End Function

        ''' <summary>The first model that is not an attachment, else the first model.</summary>
        Friend Function FirstModel() As ModelReference
            Return If(List.FirstOrDefault(Function(m) Not m.IsAttachment), List.FirstOrDefault())
        End Function
    End Class

    Public Class Levels
        Friend ReadOnly List As New List(Of Level)

        ''' <summary>The level of that name (case-insensitive), or Nothing.</summary>
        Public Function Find(ByVal name As String) As Level
            Return List.FirstOrDefault(Function(l) String.Equals(l.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>The level of that number, or Nothing.</summary>
        Public Function FindByNumber(ByVal number As Integer) As Level
            Return List.FirstOrDefault(Function(l) l.Number = number)
        End Function
    End Class

    Public Class Level
        Private ReadOnly m_name As String
        Private ReadOnly m_number As Integer

        Friend Sub New(ByVal name As String, ByVal number As Integer)
            m_name = name
            m_number = number
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Number As Integer
            Get
                Return m_number
            End Get
        End Property
    End Class

    Public Class LineStyle
        Private ReadOnly m_name As String

        Friend Sub New(ByVal name As String)
            m_name = name
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_name
            End Get
        End Property
    End Class

    Public Class ModelReference
        Private ReadOnly m_name As String
        Private ReadOnly m_isAttachment As Boolean
        Private ReadOnly m_designFile As DesignFile
        Friend ReadOnly Elements As New List(Of Element)

        Friend Sub New(ByVal name As String, ByVal isAttachment As Boolean, ByVal designFile As DesignFile)
            m_name = name
            m_isAttachment = isAttachment
            m_designFile = designFile
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property IsAttachment As Boolean
            Get
                Return m_isAttachment
            End Get
        End Property

        Public ReadOnly Property DesignFile As DesignFile
            Get
                Return m_designFile
            End Get
        End Property

        ''' <summary>The level table of the model's design file.</summary>
        Public ReadOnly Property Levels As Levels
            Get
                Return m_designFile.Levels
            End Get
        End Property

        ''' <summary>The model's top-level elements of the included types.</summary>
        Public Function Scan(ByVal criteria As ElementScanCriteria) As ElementEnumerator
            Return New ElementEnumerator(Elements.Where(Function(e) criteria.Accepts(e)).ToList())
        End Function

        ''' <summary>Makes this the application's active model.</summary>
        Public Sub Activate()
            Global.Bentley.MstnPlatformNET.InteropServices.Utilities.ComApp.ActiveModelReference = Me
        End Sub
    End Class

    Public Class ElementScanCriteria
        ''' <summary>
        ''' A new criteria starts with no types in this stub, so it accepts nothing until
        ''' IncludeType is called, whereas a new MicroStation criteria includes every type.
        ''' </summary>
        Private ReadOnly m_types As New HashSet(Of MsdElementType)
        Private m_onlyVisible As Boolean

        Public Sub ExcludeAllTypes()
            m_types.Clear()
        End Sub

        Public Sub IncludeOnlyVisible()
            m_onlyVisible = True
        End Sub

        Public Sub IncludeType(ByVal type As MsdElementType)
            m_types.Add(type)
        End Sub

        Friend Function Accepts(ByVal e As Element) As Boolean
            Return m_types.Contains(e.Type) AndAlso Not (m_onlyVisible AndAlso e.Hidden)
        End Function
    End Class

    Public Class ElementEnumerator
        Private ReadOnly m_elements As List(Of Element)
        Private m_index As Integer = -1

        Friend Sub New(ByVal elements As List(Of Element))
            m_elements = elements
        End Sub

        Public Function MoveNext() As Boolean
            m_index += 1
            Return m_index < m_elements.Count
        End Function

        Public ReadOnly Property Current As Element
            Get
                Return m_elements(m_index)
            End Get
        End Property
    End Class

    Public Structure DLong
        Public High As Integer
        Public Low As Integer
    End Structure

    Public Class Element
        Private ReadOnly m_type As MsdElementType
        Private ReadOnly m_id As DLong
        Friend Hidden As Boolean
        Friend FeatureName As String
        Friend FeatureDefinition As String

        Friend Sub New(ByVal type As MsdElementType, ByVal id As Integer)
            m_type = type
            ' Only the low word of the id is set, so High is always 0 in this stub.
            m_id.Low = id
        End Sub

        Public ReadOnly Property Type As MsdElementType
            Get
                Return m_type
            End Get
        End Property

        Public ReadOnly Property ID As DLong
            Get
                Return m_id
            End Get
        End Property

        Public ReadOnly Property IsGraphical As Boolean
            Get
                Return m_type <> MsdElementType.msdElementTypeDesignFileHeader
            End Get
        End Property

        Public ReadOnly Property IsCellElement As Boolean
            Get
                Return TypeOf Me Is CellElement
            End Get
        End Property

        Public Property Level As Level
        Public Property Color As Integer = -1
        Public Property LineWeight As Integer = -1
        Public Property LineStyle As LineStyle = New LineStyle("Style_ByLevel")

        ''' <summary>The changes are already kept in memory; nothing is written.</summary>
        Public Sub Rewrite()
        End Sub
    End Class

    Public Class CellElement
        Inherits Element

        Friend ReadOnly SubElements As New List(Of Element)

        Friend Sub New(ByVal type As MsdElementType, ByVal id As Integer)
            MyBase.New(type, id)
        End Sub

        Public Function GetSubElements() As ElementEnumerator
            Return New ElementEnumerator(SubElements)
        End Function
    End Class

    ''' <summary>Reads the FeatureName and FeatureDefinition properties of an element.</summary>
    Public Class PropertyHandler
        Private ReadOnly m_element As Element
        Private m_value As Object

        Friend Sub New(ByVal element As Element)
            m_element = element
        End Sub

        ''' <summary>True when the element has the property; GetValue then returns it.</summary>
        Public Function SelectByAccessString(ByVal accessString As String) As Boolean
            Select Case accessString
                Case "FeatureName"
                    m_value = m_element.FeatureName
                Case "FeatureDefinition"
                    m_value = m_element.FeatureDefinition
                Case Else
                    m_value = Nothing
            End Select
            Return m_value IsNot Nothing
        End Function

        Public Function GetValue() As Object
            Return m_value
        End Function
    End Class

End Namespace
