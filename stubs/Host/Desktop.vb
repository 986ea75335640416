' Stand-in of the host application's desktop API: the module and palette interfaces, the desktop
' player with its palettes, selection, events and messages, the broker, message boxes and the
' include/exclude engine. Nothing is drawn: a 3D palette only holds the objects a caller sets.

Imports System.Collections.ObjectModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Desktop.Players

Namespace Belritro.Simplebim.Developer.Desktop

    Public Interface IDesktopAddonModule
        Inherits Core.IModule
    End Interface

    Public Interface IPaletteModule
        ReadOnly Property Guid As Guid
        ReadOnly Property Name As String
        ReadOnly Property Description As String
        ReadOnly Property Image As Bitmap
        ReadOnly Property Enabled As Boolean
        ReadOnly Property UserControl As UserControl
        Sub SetPlayer(modelPlayer As SingleModelPlayer)
        Sub Load()
        Sub Unload()
    End Interface

End Namespace

Namespace Belritro.Simplebim.Developer.Desktop.Players

    Public Class RowViewSelectionChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class ActiveModelView

        Friend Sub New(modelView As ModelView)
            Me.ModelView = modelView
        End Sub

        Public ReadOnly Property ModelView As ModelView

    End Class

    ''' <summary>
    ''' The player of one model view: its selection, its palettes and the messages sent to it.
    ''' </summary>
    Public Class SingleModelPlayer

        Private ReadOnly _palettes As New List(Of KeyValuePair(Of Guid, IPaletteModule))

        Public Sub New(modelView As ModelView)
            ActiveModelView = New ActiveModelView(modelView)
        End Sub

        Public Event RowViewSelectionChanged(sender As SingleModelPlayer, e As RowViewSelectionChangedEventArgs)

        Public ReadOnly Property ActiveModelView As ActiveModelView
        Public ReadOnly Property RowViewSelection As New RowViewCollection
        Public ReadOnly Property TableViewSelection As New TableViewCollection

        ''' <summary>
        ''' The messages sent to the player, as "name: value".
        ''' </summary>
        Public ReadOnly Property SentMessages As New List(Of String)

        Public Sub SetRowViewSelection(rows As RowViewCollection)
            RowViewSelection.Clear()
            RowViewSelection.AddRange(rows)
            RaiseEvent RowViewSelectionChanged(Me, New RowViewSelectionChangedEventArgs)
        End Sub

        Public Sub SendMessage(name As String, value As String)
            SentMessages.Add(name & ": " & value)
        End Sub

        Public Sub AddPaletteInstance(paletteGuid As Guid, palette As IPaletteModule)
            _palettes.Add(New KeyValuePair(Of Guid, IPaletteModule)(paletteGuid, palette))
            palette.SetPlayer(Me)
        End Sub

        Public Function GetPaletteInstances(paletteGuid As Guid) As ReadOnlyCollection(Of IPaletteModule)
            Return _palettes.Where(Function(p) p.Key = paletteGuid).Select(Function(p) p.Value).ToList().AsReadOnly()
        End Function

    End Class

End Namespace

Namespace Belritro.Simplebim.Developer.Desktop.Geometry3D

    ''' <summary>
    ''' A 3D palette. The objects it shows and the user's selection are set by a caller, at depth
    ''' 0; the selection made through ClearSelection and AddToSelection can be read back.
    ''' </summary>
    Public Class palette3DBase
        Implements IPaletteModule

        Private _control As UserControl

        Public ReadOnly Property Selection As New RowViewCollection
        Public ReadOnly Property VisibleObjects As New RowViewCollection

        Public Function TryGetSelectedObjects(depth As Integer, rows As RowViewCollection) As Boolean
            If depth = 0 Then rows.AddRange(Selection)
            Return True
        End Function

        Public Function TryGetVisibleObjects(depth As Integer, rows As RowViewCollection) As Boolean
            If depth = 0 Then rows.AddRange(VisibleObjects)
            Return True
        End Function

        Public Sub ClearSelection(refresh As Boolean)
            Selection.Clear()
        End Sub

        Public Sub AddToSelection(rows As RowViewCollection, refresh As Boolean)
            Selection.Merge(rows)
        End Sub

        Public ReadOnly Property Guid As Guid Implements IPaletteModule.Guid
            Get
                Return New Guid(Editor.Desktop.Common.Constants.Palette3D)
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IPaletteModule.Name
            Get
                Return "3D"
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IPaletteModule.Description
            Get
                Return "3D view"
            End Get
        End Property

        Public ReadOnly Property Image As Bitmap Implements IPaletteModule.Image
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Enabled As Boolean Implements IPaletteModule.Enabled
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property UserControl As UserControl Implements IPaletteModule.UserControl
            Get
                If _control Is Nothing Then _control = New UserControl
                Return _control
            End Get
        End Property

        Public Sub SetPlayer(modelPlayer As SingleModelPlayer) Implements IPaletteModule.SetPlayer
        End Sub

        Public Sub Load() Implements IPaletteModule.Load
        End Sub

        Public Sub Unload() Implements IPaletteModule.Unload
        End Sub

    End Class

End Namespace

Namespace Belritro.Simplebim.Editor.Core.Common

    Public Enum IncludeExcludeState
        NotDecidedYet
        Included
        Excluded
    End Enum

    ''' <summary>
    ''' Classifies row and column views as included or excluded; the state is kept on each view.
    ''' </summary>
    Public Class IncludeExcludeEngine

        Private Sub New()
        End Sub

        Public Shared Function CreateEngine(modelView As ModelView) As IncludeExcludeEngine
            Return New IncludeExcludeEngine
        End Function

        Public Shared Sub IncludeColumnView(column As ColumnView)
            column.IncludeExcludeState = IncludeExcludeState.Included
        End Sub

        Public Shared Sub ClassifyRowViewsAsIncluded(rows As RowViewCollection)
            Classify(rows, IncludeExcludeState.Included)
        End Sub

        Public Shared Sub ClassifyRowViewsAsExcluded(rows As RowViewCollection)
            Classify(rows, IncludeExcludeState.Excluded)
        End Sub

        Public Shared Sub ClassifyRowViewsAsNotDecideYet(rows As RowViewCollection)
            Classify(rows, IncludeExcludeState.NotDecidedYet)
        End Sub

        Private Shared Sub Classify(rows As RowViewCollection, state As IncludeExcludeState)
            For Each row In rows
                row.IncludeExcludeState = state
            Next
        End Sub

    End Class

End Namespace

Namespace Belritro.Simplebim.Editor.Desktop.Common

    Public NotInheritable Class Constants

        Private Sub New()
        End Sub

        Public Const Palette3D As String = "6A1B5C2E-3D40-4F0B-9E21-7C5D8A3F1B64"

    End Class

    ''' <summary>
    ''' The host's main window and its player.
    ''' </summary>
    Public NotInheritable Class Broker

        Private Sub New()
        End Sub

        Public Shared Property ModelPlayer As SingleModelPlayer
        Public Shared Property Frame As Form

    End Class

    ''' <summary>
    ''' The host's message boxes; the stand-in keeps each message in Shown instead of showing it.
    ''' </summary>
    Public NotInheritable Class Messages

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Shown As New List(Of String)

        Public Shared Sub ShowInfo(text As String, caption As String, owner As Form)
            Shown.Add(text)
        End Sub

    End Class

End Namespace
