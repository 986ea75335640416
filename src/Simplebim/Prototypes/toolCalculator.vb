' Computes one numeric column of a table from a configured formula over up to three numeric input
' columns, row by row. Apply reads the table, column and formula settings from the lazily built
' Configuration, resolves the table and columns through the lookup helpers, and checks that each
' resolved column is numeric before any row is touched. It then rewrites the formula's variable
' tokens, loads each in-scope row's values into one UltraCalcManager as named references,
' evaluates the formula and adds the result to the target column. Rows with missing required
' values or a failed evaluation are reported and skipped, while setup failures end Apply before
' any cell is written. Option Compare Text makes the = and <> string comparisons in the helpers
' case-insensitive.
Option Compare Text

Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.Application
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Belritro.Simplebim.Developer.Core.DataCube.Identification
Imports Belritro.Simplebim.Developer.Core.DataCube.Layers
Imports Belritro.Simplebim.Developer.Core.Libraries

Imports Infragistics.Win.UltraWinCalcManager
Imports Infragistics.Win.CalcEngine

Imports Licensing

Namespace Simplebim.Prototypes

Public Class toolCalculator
    Implements Layers.ITemplateModule2
    Implements IWithModuleConfiguration

    ''' <summary>
    ''' Backing field for Configuration, created on its first read and reused after that.
    ''' </summary>
    Private m_ModuleConfiguration As ModuleConfiguration

    Public ReadOnly Property [Guid] As Guid Implements Layers.ITemplateModule2.Guid
        Get
            ' Builds the Guid from the same literal on every call, so the module's identity stays
            ' constant between runs.
            Return New Guid("1db8fd8e-bd63-4fcb-8ca8-fd45d01d2722")
        End Get
    End Property
    Public ReadOnly Property Name As String Implements Layers.ITemplateModule2.Name
        Get
            Return "[Prototypes] Calculator (DEV)"
        End Get
    End Property
    Public ReadOnly Property OldNames As System.Collections.ObjectModel.ReadOnlyCollection(Of String) Implements Layers.ITemplateModule2.OldNames
        Get
            ' Returns Nothing rather than an empty collection.
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Description As String Implements Layers.ITemplateModule2.Description
        Get
            Return "A prototyping tool."
        End Get
    End Property
    Public ReadOnly Property Image As Bitmap Implements Layers.ITemplateModule2.Image
        Get
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Enabled As Boolean Implements Layers.ITemplateModule2.Enabled
        Get
            Dim showMessages As Boolean
            showMessages = True
            ' The date check runs first. If it fails, the getter returns False and the version
            ' check is skipped. Both checks receive showMessages as True.
            If Not LicenseChecker.IsLicenseDateValid(K6fmHw0YnOjqeTfPtj.ReleaseInfo.GetReleaseDate(), Me.Name, showMessages) Then Return False
            If Not LicenseChecker.CheckVersionCompatibility(K6fmHw0YnOjqeTfPtj.ReleaseInfo.GetVersion(), Me.Name, showMessages) Then Return False
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Apply adds cells directly to model rows, so it reports itself as not undoable but as
    ''' changing both the model and the model view.
    ''' </summary>
    Public ReadOnly Property IsUndoable As Boolean Implements Layers.ITemplateModule2.IsUndoable
        Get
            Return False
        End Get
    End Property
    Public ReadOnly Property ModelChanged As Boolean Implements Layers.ITemplateModule2.ModelChanged
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property ModelViewChanged As Boolean Implements Layers.ITemplateModule2.ModelViewChanged
        Get
            Return True
        End Get
    End Property
    Public ReadOnly Property ReferenceGeometryChanged As Boolean Implements Layers.ITemplateModule2.ReferenceGeometryChanged
        Get
            Return False
        End Get
    End Property
    Public Sub Apply(modelView As DataModelView.ModelView) Implements Layers.ITemplateModule2.Apply
        Dim tableName, xColumnName, yColumnName, zColumnName, targetColumnName, formula As String
        Dim calc As UltraCalcManager
        Dim tView As TableView
        Dim xColumn, yColumn, zColumn As ColumnView
        Dim targetCol As ColumnView
        Dim useX, useY, useZ As Boolean
        Dim calculateResult As UltraCalcValue

        tableName = String.Empty
        xColumnName = String.Empty
        yColumnName = String.Empty
        zColumnName = String.Empty
        targetColumnName = String.Empty
        formula = String.Empty
        tView = Nothing
        xColumn = Nothing
        yColumn = Nothing
        zColumn = Nothing
        targetCol = Nothing


        ' Whatever TryGetValue leaves for a missing key, the whitespace check below treats an
        ' empty or Nothing value as absent.
        Configuration.TryGetValue(GetString(10526), tableName)
        Configuration.TryGetValue(GetString(10552), xColumnName)
        Configuration.TryGetValue(GetString(10558), yColumnName)
        Configuration.TryGetValue(GetString(10564), zColumnName)
        Configuration.TryGetValue(GetString(10570), targetColumnName)
        Configuration.TryGetValue(GetString(10602), formula)

        ' Only the table, x column, target column and formula are mandatory. The y and z columns
        ' may be left unset.
        If String.IsNullOrWhiteSpace(tableName) OrElse String.IsNullOrWhiteSpace(xColumnName) OrElse String.IsNullOrWhiteSpace(targetColumnName) OrElse String.IsNullOrWhiteSpace(formula) Then
            ReportError(GetString(10620))
            Exit Sub
        End If

        If Not TryGetTableView(tableName, modelView, tView) Then
            ReportError(String.Format("Could not find table from identity: '{0}'", tableName))
            Exit Sub
        End If

        ' TryGetColumn reports its own error, so a failed lookup just ends Apply.
        If Not TryGetColumn(xColumnName, tView, xColumn) Then Exit Sub
        ' The y and z columns are looked up only when configured. Otherwise they stay Nothing, and
        ' every later step skips them.
        If Not String.IsNullOrWhiteSpace(yColumnName) AndAlso Not TryGetColumn(yColumnName, tView, yColumn) Then Exit Sub
        If Not String.IsNullOrWhiteSpace(zColumnName) AndAlso Not TryGetColumn(zColumnName, tView, zColumn) Then Exit Sub
        If Not TryGetColumn(targetColumnName, tView, targetCol) Then Exit Sub

        ' All type checks finish before the row loop, so a non-numeric column stops the run with
        ' no cells written.
        If Not xColumn.IsNumericColumn Then
            ReportError(String.Format("The column {0} is not numeric. It is a {1}", xColumnName, xColumn.ColumnType.ToString()))
            Exit Sub
        End If
        If yColumn IsNot Nothing AndAlso Not yColumn.IsNumericColumn Then
            ReportError(String.Format("The column {0} is not numeric. It is a {1}", yColumnName, yColumn.ColumnType.ToString()))
            Exit Sub
        End If
        If zColumn IsNot Nothing AndAlso Not zColumn.IsNumericColumn Then
            ReportError(String.Format("The column {0} is not numeric. It is a {1}", zColumnName, zColumn.ColumnType.ToString()))
            Exit Sub
        End If
        If Not targetCol.IsNumericColumn Then
            ReportError(String.Format("The column {0} is not numeric. It is a {1}", targetColumnName, targetCol.ColumnType.ToString()))
            Exit Sub
        End If

        ' The same resource strings used as configuration keys for x, y and z are the tokens
        ' searched for in the formula text. Replace is ordinal and case-sensitive, because Option
        ' Compare does not affect method calls.
        formula = formula.Replace(GetString(10552), GetString(10984))
        formula = formula.Replace(GetString(10558), GetString(10994))
        formula = formula.Replace(GetString(10564), GetString(11004))

        useX = False
        useY = False
        useZ = False
        ' The flags come from the rewritten formula. A column that is configured but not
        ' referenced in the formula is therefore never required to have a value.
        If formula.Contains(GetString(10984)) Then useX = True
        If formula.Contains(GetString(10994)) Then useY = True
        If formula.Contains(GetString(11004)) Then useZ = True

        ' One calculator serves every row. Its references are cleared per row, and it is disposed
        ' once after the loop.
        calc = New UltraCalcManager

        For Each row As RowView In tView.InScopeRows
            Dim xValue As Nullable(Of Double) = Nothing
            Dim yValue As Nullable(Of Double) = Nothing
            Dim zValue As Nullable(Of Double) = Nothing

            xValue = GetNumericValue(row, xColumn)
            If yColumn IsNot Nothing Then yValue = GetNumericValue(row, yColumn)
            If zColumn IsNot Nothing Then zValue = GetNumericValue(row, zColumn)

            ' A row is skipped only when a variable the formula uses has no value. For example, if
            ' the formula uses x and y and a row has x = 2 but no y cell, HasRequiredValue(True,
            ' Nothing) is False and a warning is logged.
            If Not HasRequiredValue(useX, xValue) OrElse Not HasRequiredValue(useY, yValue) OrElse Not HasRequiredValue(useZ, zValue) Then
                ReportWarning("Error getting values for row " + row.Key.ToString())
                Continue For
            End If

            ' Clearing first ensures a value from the previous row cannot be reused when the
            ' current row lacks that cell.
            calc.ResetNamedReferences()

            ' Invariant culture keeps the decimal point as '.', so 1.5 is passed as "1.5" even
            ' under a locale that writes "1,5".
            If xValue.HasValue Then calc.NamedReferences.Add(GetString(10552), xValue.Value.ToString(Globalization.CultureInfo.InvariantCulture))
            If yValue.HasValue Then calc.NamedReferences.Add(GetString(10558), yValue.Value.ToString(Globalization.CultureInfo.InvariantCulture))
            If zValue.HasValue Then calc.NamedReferences.Add(GetString(10564), zValue.Value.ToString(Globalization.CultureInfo.InvariantCulture))

            Try
                calculateResult = calc.Calculate(formula)
                ' An error result is reported, but the loop carries on with the next row.
                If calculateResult.IsError Then
                    ReportError(calculateResult.ToString)
                Else
                    ' The first case matching the target column's type decides the cell value
                    ' class. Any other column type gets no cell written.
                    Select Case True
                        Case targetCol.ColumnType = ColumnType.Measure
                            row.ModelRow.Cells.Add(targetCol.Key, New MeasureValue(calculateResult.ToDouble))
                        Case targetCol.ColumnType = ColumnType.IntegerValue
                            row.ModelRow.Cells.Add(targetCol.Key, New IntegerValue(calculateResult.ToInt))
                        Case targetCol.ColumnType = ColumnType.DoubleValue
                            row.ModelRow.Cells.Add(targetCol.Key, New DoubleValue(calculateResult.ToDouble))
                    End Select
                End If
            Catch ex As Exception
                ' Exceptions from calculation or cell writing are downgraded to a per-row warning,
                ' so one bad row does not stop the rest.
                ReportWarning("Error calculating values for row " + row.Key.ToString())
            End Try
        Next row
        calc.Dispose()

        Exit Sub

    End Sub
    Public ReadOnly Property Configuration As ModuleConfiguration Implements IWithModuleConfiguration.Configuration
        Get
            ' The configuration is built on first access with a single entry and reused on every
            ' later call.
            If m_ModuleConfiguration Is Nothing Then
                m_ModuleConfiguration = New ModuleConfiguration

                m_ModuleConfiguration.Add(GetString(11170))

            End If
            Return m_ModuleConfiguration
        End Get
    End Property

#Region "Helper Functions"

    ''' <summary>
    ''' Returns True when the variable is unused or is used and has a value. Only used-but-missing
    ''' returns False, for example (True, Nothing) gives False while (False, Nothing) gives True.
    ''' </summary>
    Private Function HasRequiredValue(isUsed As Boolean, value As Nullable(Of Double)) As Boolean
        If isUsed = True AndAlso value.HasValue Then
            Return True
        ElseIf isUsed = False Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Searches by identity and by name first. If that fails, the name is mapped to an IFC4 key and
    ''' searched by identity only. On failure it reports an error naming the column text and the
    ''' table.
    ''' </summary>
    Private Function TryGetColumn(columnIdentityName As String, tableView As TableView, ByRef column As ColumnView) As Boolean
        Dim found As Boolean

        If String.IsNullOrWhiteSpace(columnIdentityName) Then
            columnIdentityName = String.Empty
            found = False
        End If

        If TryGetSingleColumn(columnIdentityName, tableView, True, column) Then
            found = True
        Else
            Dim ifcKey As String = String.Empty
            If IFC4.Identities.TryGetIFC4Key(columnIdentityName, ifcKey) Then
                found = TryGetSingleColumn(ifcKey, tableView, False, column)
            End If
        End If

        If Not found Then
            ReportError(String.Format(GetString(11202), columnIdentityName, tableView.Name))
        End If

        Return found

    End Function
    ''' <summary>
    ''' Tries three strategies in order and returns on the first hit. These are a cube identity
    ''' lookup limited to in-scope tables, then a trimmed case-insensitive match on table names,
    ''' then the same match on each table's identity names.
    ''' </summary>
    Private Function TryGetTableView(tableIdentityName As String, modelView As ModelView, ByRef iTable As TableView) As Boolean
        Dim tIdentity As IdentityBase = Nothing
        Dim t As Table
        Dim foundTable As TableView

        ' Trimming lets " Walls " find the identity "Walls". The upper-casing at the later step
        ' makes "walls" match a table named "Walls " as well.
        tableIdentityName = tableIdentityName.Trim

        If modelView.Cube.Identities.TryGetValue(tableIdentityName, tIdentity) Then
            ' A table that exists in the model but is outside the view's scope is not returned
            ' here. The search then falls through to the name scans over in-scope tables.
            t = modelView.Model.Tables(tIdentity)
            If t IsNot Nothing Then
                foundTable = modelView.InScopeTables(t.Key)
                If foundTable IsNot Nothing Then
                    iTable = foundTable
                    Return True
                End If
            End If
        End If

        tableIdentityName = tableIdentityName.ToUpper

        For Each foundTable In modelView.InScopeTables
            If foundTable.Name.ToUpper.Trim <> tableIdentityName Then Continue For
            iTable = foundTable
            Return True
        Next foundTable

        For Each foundTable In modelView.InScopeTables
            For Each tIdentity In foundTable.Identities
                If tIdentity.Name.ToUpper.Trim <> tableIdentityName Then Continue For
                iTable = foundTable
                Return True
            Next tIdentity
        Next foundTable

        Return False

    End Function
    ''' <summary>
    ''' Uses the same three-step order as TryGetTableView, applied to columns. When alsoSearchName
    ''' is False, only the identity lookup runs, which is how the IFC4 key fallback is searched.
    ''' </summary>
    Private Function TryGetSingleColumn(columnIdentityName As String, tableView As TableView, alsoSearchName As Boolean, ByRef column As ColumnView) As Boolean
        Dim cIdentity As IdentityBase = Nothing
        Dim c As ColumnBase
        Dim col As ColumnView

        columnIdentityName = columnIdentityName.Trim

        If tableView.ModelView.Cube.Identities.TryGetValue(columnIdentityName, cIdentity) Then
            c = tableView.ModelTable.Columns(cIdentity.Key)
            If c IsNot Nothing Then
                col = tableView.InScopeColumns.Item(c.Key)
                If col IsNot Nothing Then
                    column = col
                    Return True
                End If
            End If
        End If

        ' The IFC4 fallback passes False here, so a key that fails the identity lookup is never
        ' matched against column names.
        If Not alsoSearchName Then Return False

        columnIdentityName = columnIdentityName.ToUpper

        For Each col In tableView.InScopeColumns
            If col.Name.ToUpper.Trim = columnIdentityName Then
                column = col
                Return True
            End If
        Next col

        For Each col In tableView.InScopeColumns
            For Each cIdentity In col.Identities
                If cIdentity.Name.ToUpper.Trim <> columnIdentityName Then Continue For
                column = col
                Return True
            Next cIdentity
        Next col

        Return False
    End Function
    ''' <summary>
    ''' Returns Nothing when the column is not one of the three numeric types or the row has no cell
    ''' for it. Apply relies on this to detect missing values.
    ''' </summary>
    Private Function GetNumericValue(row As RowView, column As ColumnView) As Nullable(Of Double)
        Dim result As Nullable(Of Double)

        result = Nothing

        If column.ColumnType = ColumnType.Measure Then
            Dim value As MeasureValue = Nothing
            If row.ModelRow.Helper.TryGetMeasureValue(column.ModelColumn, value) Then
                result = value.Value
            End If
        ElseIf column.ColumnType = ColumnType.DoubleValue Then
            Dim value As DoubleValue = Nothing
            If row.ModelRow.Helper.TryGetDoubleValue(column.ModelColumn, value) Then
                result = value.Value
            End If
        ElseIf column.ColumnType = ColumnType.IntegerValue Then
            Dim value As IntegerValue = Nothing
            If row.ModelRow.Helper.TryGetIntegerValue(column.ModelColumn, value) Then
                ' Integer cells are widened to Double so every variable reaches the formula as a
                ' Double. For example, 3 becomes 3.0.
                result = Convert.ToDouble(value.Value)
            End If
        End If

        Return result

    End Function
    ''' <summary>
    ''' Looks up text by index in the shared string table. Apply uses this for configuration keys,
    ''' formula tokens and messages.
    ''' </summary>
    Friend Shared Function GetString(index As Integer) As String
        Return Resources2.StringTable.GetString(index)
    End Function

#End Region


End Class
End Namespace
