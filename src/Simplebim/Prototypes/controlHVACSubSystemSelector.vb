' Selects, in the 3D view, the objects linked to the user's current selection through shared
' distribution systems, rerunning each time the player reports a selection change while the On
' checkbox is ticked. The selection-changed handler calls SetClipped, which reads the first 3D
' palette's selection and every palette's visible objects, then calls FindReferencedObjects once
' per selected object. FindReferencedObjects walks the model's relationship rows outward from that
' object, round after round. SetClipped maps the rows found back to in-scope row views and swaps
' them into every 3D palette's selection. Toggling the checkbox sends a message to the player.
Imports Belritro.Simplebim.Developer.Desktop.Players
Imports Belritro.Simplebim.Developer.Desktop
Imports Belritro.Simplebim.Developer.Desktop.Geometry3D
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Editor.Desktop.Common
Imports DataModel = Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Query = Belritro.Simplebim.Developer.Core.DataCube.Query


Namespace Simplebim.Prototypes
Public Class controlHVACSubSystemSelector
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Declared WithEvents so that the Handles clause below attaches to whichever player this field
    ''' currently holds.
    ''' </summary>
    Private WithEvents _player As SingleModelPlayer
    Dim AddonDisabled As Boolean

    Public Sub New(ByVal player As SingleModelPlayer)
        Me._player = player

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Sets the direction option to its first entry at start-up; SetClipped reads this option's
        ' value on every run.
        Me.UltraOptionSetDirection.CheckedIndex = 0
        AddonDisabled = False
    End Sub

    Friend Sub ClearPlayer()
        ' Clearing a WithEvents field also detaches the Handles handlers, so selection changes
        ' from the old player stop reaching this control.
        Me._player = Nothing
    End Sub

    Private Sub _player_rowViewSelectionChanged(c As SingleModelPlayer, o As RowViewSelectionChangedEventArgs) Handles _player.RowViewSelectionChanged
        If AddonDisabled Then Exit Sub
        ' With the On checkbox cleared, selection changes pass through and the user's own
        ' selection stays unchanged.
        If UltraCheckEditorOn.Checked = False Then Exit Sub

        SetClipped(Me._player)

    End Sub

    Private Sub SetClipped(ByVal c As SingleModelPlayer)
        Dim objectlist As RowViewCollection
        Dim selObjects As RowViewCollection
        Dim notFilteredObject As RowViewCollection
        Dim finalSelObject As RowViewCollection

        selObjects = New RowViewCollection
        Dim tableSpaces As DataModel.Table = Nothing
        tableSpaces = c.ActiveModelView.ModelView.Model.Tables("MEPSPACETABLE")

        ' The run stops only when the space table exists and has no rows; if the table is missing,
        ' processing continues.
        If Not tableSpaces Is Nothing Then
            If tableSpaces.Rows.Count <= 0 Then
                Messages.ShowInfo("No objects in the current view. Unable to process Due", "HVAC Subsystem Selector", Broker.Frame)
                Exit Sub
            End If
        End If

        Dim paletteInstances3D As System.Collections.ObjectModel.ReadOnlyCollection(Of IPaletteModule) = c.GetPaletteInstances(New Guid(Belritro.Simplebim.Editor.Desktop.Common.Constants.Palette3D))
        objectlist = New RowViewCollection

        ' Only the first 3D palette's depth-0 selection is read: the loop exits after one pass,
        ' and also exits if that read fails, which leaves objectlist empty.
        For Each imodule As palette3DBase In paletteInstances3D
            If imodule.TryGetSelectedObjects(0, selObjects) = False Then Exit For

            For Each selView As RowView In selObjects
                objectlist.Add(selView)
            Next
            Exit For
        Next

        notFilteredObject = New RowViewCollection
        Dim filterrows As New Query.RowCollection

        ' Collects what is visible at depths 0 to 2 in every 3D palette; FindReferencedObjects
        ' uses these rows to decide which objects with geometry it may add.
        For Each imodule As palette3DBase In paletteInstances3D
            For depth As Integer = 0 To 2
                Dim tempselObject As RowViewCollection = New RowViewCollection
                imodule.TryGetVisibleObjects(depth, tempselObject)
                notFilteredObject.Merge(tempselObject)
            Next
        Next

        For Each visibleView As RowView In notFilteredObject
            filterrows.Add(visibleView.ModelRow)
        Next

        finalSelObject = New RowViewCollection
        Dim objLocalRows As Query.RowCollection

        For Each o As RowView In objectlist
            objLocalRows = Nothing
            ' The option value is compared case-insensitively, so "Windows" and "WINDOWS" both
            ' pick the window designator; any other value picks the HVAC one.
            If DirectCast(UltraOptionSetDirection.Value, String).ToUpper = "WINDOWS" Then
                objLocalRows = FindReferencedObjects(o.ModelRow, "copredwind.DistributionSystem", filterrows)
            Else
                objLocalRows = FindReferencedObjects(o.ModelRow, "copredhvac.DistributionSystem", filterrows)
            End If

            If objLocalRows.Count <= 0 Then Continue For

            For Each objModelRow As DataModel.Row In objLocalRows
                Dim hvacobjectRowView As RowView = Nothing
                ' Rows outside the active view's scope have no row view and are dropped; Contains
                ' keeps an object reached from two selected objects from being added twice.
                If c.ActiveModelView.ModelView.TryGetInScopeRow(objModelRow.Reference, hvacobjectRowView) Then
                    If finalSelObject.Contains(hvacobjectRowView) Then Continue For
                    finalSelObject.Add(hvacobjectRowView)
                End If
            Next

        Next

        ' If nothing in scope was found, the current selection is left as it is rather than
        ' cleared.
        If finalSelObject.Count <= 0 Then Exit Sub

        For Each imodule As palette3DBase In paletteInstances3D
            imodule.ClearSelection(False)
            imodule.AddToSelection(finalSelObject, True)
        Next

    End Sub

    ''' <summary>
    ''' Breadth-first search from inputRow. filterrowCollection is both the visited set and the
    ''' result, and it starts with inputRow, so the result always holds at least the input row. Each
    ''' round expands only the rows added in the previous round (nextRows). The loop ends after a
    ''' round that adds nothing new. For example, selected duct A leads to system S, S to a visible
    ''' product P, and P is added; the next round expands from P alone.
    ''' </summary>
    Private Function FindReferencedObjects(ByVal inputRow As DataModel.Row, ByVal referenceDesignator As String, ByVal filterInRows As Query.RowCollection) As Query.RowCollection
        'Find objects referenced to the distribution system of the input object
        Dim objLocalRows As Query.RowCollection = Nothing
        Dim distributionSystemRows As Query.RowCollection = Nothing
        Dim distributionSystemRow, associationLocalRow, identifierObjectRow, ProductTaggedDesignatorRow As DataModel.Row
        Dim FoundSystemTypeRelationship As Boolean
        Dim FoundAssociationObject As Boolean
        Dim foundProductDesignator As Boolean
        Dim referenceDesignatorResult As String
        Dim referenceRows As Query.RowCollection
        Dim searchRows As Query.RowCollection
        Dim nextRows As Query.RowCollection

        Dim filterrowCollection As New Query.RowCollection
        filterrowCollection.Add(inputRow)
        FoundAssociationObject = True
        searchRows = New Query.RowCollection
        nextRows = New Query.RowCollection
        nextRows.Add(inputRow)

        While FoundAssociationObject
            FoundAssociationObject = False
            ' The frontier is copied into searchRows before nextRows is cleared, so rows found in
            ' this round are queued for the next round instead of being visited now.
            searchRows.Clear()
            For Each dSystemRow As DataModel.Row In nextRows
                searchRows.Add(dSystemRow)
            Next
            nextRows.Clear()

            For Each objRow As DataModel.Row In searchRows
                If Not objRow.Helper.TryGetReferencedRows("MEPReferencedDistributionItems", objLocalRows) Then Continue For

                For Each iRow As DataModel.Row In objLocalRows
                    distributionSystemRow = Nothing
                    If Not iRow.Helper.TryGetReferencedRow("SystemTypeRelationship", distributionSystemRow) Then Continue For

                    referenceDesignatorResult = String.Empty
                    ' The designator only rejects a system when its string can be read and differs
                    ' case-insensitively; a system without ReferenceDesignatorLong is still
                    ' followed.
                    If distributionSystemRow.Helper.TryGetString("ReferenceDesignatorLong", referenceDesignatorResult) Then
                        If referenceDesignator.ToLower <> referenceDesignatorResult.ToLower Then Continue For
                    End If

                    distributionSystemRows = Nothing
                    FoundSystemTypeRelationship = False
                    ' Group relationships take precedence; assignment relationships are tried only
                    ' when the group lookup fails.
                    If distributionSystemRow.Helper.TryGetReferencedRows("MEPGroupRelationship", distributionSystemRows) Then
                        FoundSystemTypeRelationship = True
                    ElseIf distributionSystemRow.Helper.TryGetReferencedRows("MEPAssignmentRelationship", distributionSystemRows) Then
                        FoundSystemTypeRelationship = True
                    End If
                    If Not FoundSystemTypeRelationship Then Continue For

                    'Find Product Type Object
                    For Each associationRow As DataModel.Row In distributionSystemRows
                        associationLocalRow = Nothing
                        Dim ProductTypeRow As DataModel.Row = Nothing
                        If Not associationRow.Helper.TryGetReferencedRow("MEPHasAssignmentsRelationship", associationLocalRow) Then Continue For

                        identifierObjectRow = Nothing
                        ' If the association points back at the system itself, the product type
                        ' linked from the association row is the object whose identified members
                        ' are searched; otherwise the association's target is used directly.
                        If associationLocalRow = distributionSystemRow Then
                            If associationRow.Helper.TryGetReferencedRow("ProductTypeRelationship", ProductTypeRow) Then
                                identifierObjectRow = ProductTypeRow
                            End If
                        Else
                            identifierObjectRow = associationLocalRow
                        End If
                        If identifierObjectRow Is Nothing Then Continue For

                        referenceRows = Nothing
                        If Not identifierObjectRow.Helper.TryGetReferencedRows("MEPIdentifiedObjectRelationship", referenceRows) Then Continue For

                        For Each joinRow As DataModel.Row In referenceRows
                            ProductTaggedDesignatorRow = Nothing
                            If Not joinRow.Helper.TryGetReferencedRow("MEPAssignedToGroupRelationship", ProductTaggedDesignatorRow) Then Continue For

                            foundProductDesignator = False
                            ' Objects with 3D geometry count only if currently visible; objects
                            ' without geometry count only when the no-geometry checkbox is ticked.
                            If ProductTaggedDesignatorRow.HasReferenceGeometry3D Then
                                If filterInRows.Contains(ProductTaggedDesignatorRow) Then
                                    foundProductDesignator = True
                                End If
                            Else
                                If Me.UltraCheckEditorSelectObjNoGeometry.Checked Then
                                    foundProductDesignator = True
                                End If
                            End If
                            If Not foundProductDesignator Then Continue For

                            ' Skipping rows already collected stops cycles in the relationship
                            ' graph and guarantees the loop terminates, because each row can enter
                            ' the frontier at most once.
                            If filterrowCollection.Contains(ProductTaggedDesignatorRow) Then Continue For
                            filterrowCollection.Add(ProductTaggedDesignatorRow)
                            nextRows.Add(ProductTaggedDesignatorRow)
                            FoundAssociationObject = True
                        Next
                    Next
                Next
            Next
        End While

        Return filterrowCollection
    End Function

    Private Sub UltraCheckEditorOn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraCheckEditorOn.CheckedChanged
        ' Checking sends "CheckAddonStillDisabled" and unchecking sends "DisableAddOn", both under
        ' the same "MessageFromApplication" key through the player.
        If Me.UltraCheckEditorOn.Checked Then
            Me._player.SendMessage("MessageFromApplication", "CheckAddonStillDisabled")
        Else
            Me._player.SendMessage("MessageFromApplication", "DisableAddOn")
        End If
    End Sub

End Class
End Namespace
