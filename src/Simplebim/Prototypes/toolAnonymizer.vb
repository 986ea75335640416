Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.DataCube.Commands
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Licensing
Imports K6fmHw0YnOjqeTfPtj
Imports Resources2

Namespace Simplebim.Prototypes

' Prototypical implementation of a very simple data cube tool.
Public Class toolAnonymizer
    Implements ITemplateModule2

    Private _MadeChanges As Boolean, _rng As Random

    Public ReadOnly Property Guid As Guid Implements ITemplateModule2.Guid
        Get
            Return New Guid(StringTable.GetString(7224))
        End Get
    End Property
    Public ReadOnly Property Name As String Implements ITemplateModule2.Name
        Get
            Return "Anonymizer"
        End Get
    End Property
    Public ReadOnly Property Description As String Implements ITemplateModule2.Description
        Get
            Return "Replaces potentially sensitive text with nonsense."
        End Get
    End Property
    Public ReadOnly Property Image As System.Drawing.Bitmap Implements ITemplateModule2.Image
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Enabled As Boolean Implements ITemplateModule2.Enabled
        Get
            Dim IsThere As Boolean = True
            ' The licence date is checked before version compatibility, and failing either check
            ' disables the tool.
            If Not LicenseChecker.IsLicenseDateValid(ReleaseInfo.GetReleaseDate(), Name, IsThere) Then
                Return False
            ElseIf Not LicenseChecker.CheckVersionCompatibility(ReleaseInfo.GetVersion(), Name, IsThere) Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    Public ReadOnly Property IsUndoable As Boolean Implements ITemplateModule2.IsUndoable
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property OldNames As System.Collections.ObjectModel.ReadOnlyCollection(Of String) Implements ITemplateModule2.OldNames
        Get
            Return Nothing
        End Get
    End Property

    ' Where the actual action takes place.
    Public Sub Apply(modelView As ModelView) Implements ITemplateModule2.Apply
        Dim engine As CommandEngine
        Dim isRoot As Boolean
        Dim table As Table

        ' Reset on each run so the flag reflects only this call.
        _MadeChanges = False

        ' Initialize random.
        _rng = New Random

        engine = CommandEngine.Create()
        ' Only the call that opens the undo scope closes it. When an outer scope is already open,
        ' every cell change here joins the caller's undo step instead of forming its own.
        If Not engine.IsInUndoScope Then
            isRoot = True
            engine.BeginUndoScope()
        Else
            isRoot = False
        End If

        Try
            table = modelView.Model.Tables(StringTable.GetString(7494))
            For Each row As Row In table.Rows
                SetAlias(row, StringTable.GetString(7518), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(7572), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(7640), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(7690), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(7756), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(7832), engine, modelView.Model)
            Next

            table = modelView.Model.Tables(StringTable.GetString(7912))
            For Each row As Row In table.Rows
                SetAlias(row, StringTable.GetString(7944), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(8006), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(8060), engine, modelView.Model)
            Next

            table = modelView.Model.Tables(StringTable.GetString(8112))
            For Each row As Row In table.Rows
                SetAlias(row, StringTable.GetString(8156), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(8230), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(8284), engine, modelView.Model)
            Next

            table = modelView.Model.Tables(StringTable.GetString(8352))
            For Each row As Row In table.Rows
                SetAlias(row, StringTable.GetString(8394), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(8452), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(8534), engine, modelView.Model)
            Next

            table = modelView.Model.Tables(StringTable.GetString(8620))
            For Each row As Row In table.Rows
                SetUserNameAlias(row, StringTable.GetString(8666), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(8716), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(8774), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(8846), engine, modelView.Model)
                AnonStringList(row, StringTable.GetString(8926), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(8998), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(9064), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(9120), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(9180), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(9248), engine, modelView.Model)
            Next

            table = modelView.Model.Tables(StringTable.GetString(9310))
            For Each row As Row In table.Rows
                ' The first three columns repeat those of the previous table.
                SetUserNameAlias(row, StringTable.GetString(8666), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(8716), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(8774), engine, modelView.Model)
                AnonStringList(row, StringTable.GetString(9358), engine, modelView.Model)
                AnonStringList(row, StringTable.GetString(9440), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(9522), engine, modelView.Model)
                AnonStringList(row, StringTable.GetString(9594), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(9690), engine, modelView.Model)
                AnonStringList(row, StringTable.GetString(9768), engine, modelView.Model)
            Next

            table = modelView.Model.Tables(StringTable.GetString(9842))
            For Each row As Row In table.Rows
                ' This column gets a fixed value instead of a random alias.
                SetStringValue(row, StringTable.GetString(9880), StringTable.GetString(9928), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(9954), engine, modelView.Model)
                SetAlias(row, StringTable.GetString(10024), engine, modelView.Model)
            Next
        Finally
            ' Closes the scope opened above, so all cell commands from this run undo as one step.
            If isRoot Then
                engine.EndUndoScope()
            End If
        End Try
    End Sub

    Public ReadOnly Property ModelChanged As Boolean Implements ITemplateModule2.ModelChanged
        Get
            Return _MadeChanges
        End Get
    End Property
    Public ReadOnly Property ModelViewChanged As Boolean Implements ITemplateModule2.ModelViewChanged
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements ITemplateModule2.ReferenceGeometryChanged
        Get
            Return False
        End Get
    End Property

    Private Sub SetAlias(row As Row, colname As String, engine As CommandEngine, model As Model)
        SetStringValue(row, colname, GetAnonAlias(_rng, 10), engine, model)
    End Sub

    Private Sub SetUserNameAlias(row As Row, colname As String, engine As CommandEngine, model As Model)
        ' This field is blanked rather than given a random alias. It passes the same checks, so a
        ' cell with no string stays as it is.
        SetStringValue(row, colname, String.Empty, engine, model)
    End Sub

    ' Set the given value on the specified column.
    Private Sub SetStringValue(row As Row, colname As String, newname As String, engine As CommandEngine, model As Model)
        Dim col As ColumnBase = Nothing, currentValue As String = Nothing

        ' A table without this column is skipped silently, so the same column list can be applied
        ' to tables that lack some of the columns.
        If Not row.Table.TryGetColumn(colname, col) Then
            Return
        End If

        ' Columns of any other type are left unchanged, even when the name matches.
        If col.ColumnType <> ColumnType.String Then
            Return
        End If

        ' Only single-valued cells that already hold a string are overwritten. The value read into
        ' currentValue is not used; the call only tests that a string is present, so cells without
        ' one stay untouched.
        If col.AggregationType <> AggregationType.[Single] OrElse Not row.Helper.TryGetString(col, currentValue) Then
            Return
        End If

        Dim command As New SetCellValuesString(col, row, newname)

        ' Each cell is a separate command. Grouping them into one undo step depends on the scope
        ' handled in Apply.
        engine.DoModelCommandWithUndo(model, command)
        _MadeChanges = True
    End Sub

    Private Sub AnonStringList(row As Row, colname As String, engine As CommandEngine, model As Model)
        Dim col As ColumnBase = Nothing, currentValues As StringValueList = Nothing

        If Not row.Table.TryGetColumn(colname, col) Then
            Return
        End If

        ' Only list-valued string cells that already hold a list are handled. The new list has the
        ' same number of items as the old one, e.g. three names become three random aliases, and
        ' an empty list is replaced by an empty list.
        If Not (col.ColumnType = ColumnType.String AndAlso col.AggregationType = AggregationType.List AndAlso row.Helper.TryGetStringValueList(col, currentValues)) Then
            Return
        End If

        Dim AnonValues As New StringValueList

        ' The old items are only counted; none of their text is carried over.
        For Each s As String In currentValues.Items
            AnonValues.AddItem(GetAnonAlias(_rng, 10))
        Next

        Dim Command As New SetCellValues(col, row, AnonValues)

        engine.DoModelCommandWithUndo(model, Command)
        _MadeChanges = True
    End Sub

    ' Build a random alias of the given length.
    Private Function GetAnonAlias(rng As Random, length As Integer) As String
        Dim chartable As String = "1234567890abcdefghijklmnopqrstuvwxyz"
        Dim i As Integer, pos As Integer
        Dim AnonAlias As New System.Text.StringBuilder()

        For i = 1 To length
            ' The upper bound of Random.Next is exclusive, so pos runs from 0 to 35 and every one
            ' of the 36 characters can be picked. With length 10 that gives 36^10 possible
            ' aliases.
            pos = rng.Next(0, chartable.Length)
            AnonAlias.Append(chartable.Substring(pos, 1))
        Next i

        Return AnonAlias.ToString()

    End Function

End Class
End Namespace
