Imports Belritro.Simplebim.Developer.Core
Imports Belritro.Simplebim.Developer.Core.DataCube
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.CellValues
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModel.Columns
Imports Belritro.Simplebim.Developer.Core.DataCube.DataModelView
Imports Simplebim.Prototypes

''' <summary>
''' Each test starts from a fresh instance, because xUnit builds one per test, so every test gets
''' its own empty model with one table named Walls, and the helpers below add rows and columns to
''' that table.
''' </summary>
Public Class DataToolTests

    Private ReadOnly _model As New Model(New Cube)
    ''' <summary>
    ''' The table identity is registered as "Walls". The combiner tests address the table by that
    ''' name, once written in lower case.
    ''' </summary>
    Private ReadOnly _table As Table = _model.Tables.Add(_model.Cube.Identities.Add("Walls", "Walls"))

    Public Sub New()
        ' Application.ReportedErrors is reached through the type and not through this instance, so
        ' it carries over between tests. Clearing it here lets the assertions see only what the
        ' current test reported.
        Application.ReportedErrors.Clear()
    End Sub

    ''' <summary>
    ''' A row with the given string values in the named columns; Nothing leaves a cell empty.
    ''' </summary>
    Private Function AddRow(columnNames As String(), ParamArray values As String()) As Row
        ' Every call asks for the named columns again. The first test expects 5 columns (three
        ' names plus the tool's two), which shows that repeated calls end with one column per
        ' name. values is read by the same index as columnNames, so it needs at least as many
        ' entries.
        Dim row = _table.Rows.Add()
        For index = 0 To columnNames.Length - 1
            Dim column = _table.Columns.Add(_model.Cube.Identities.Add(columnNames(index), columnNames(index)), ColumnType.String)
            If values(index) IsNot Nothing Then row.Cells.Add(column.Key, values(index))
        Next
        Return row
    End Function

    ''' <summary>
    ''' Pairs the two cells that the encoding tool writes, so one Assert.Equal checks the class and
    ''' the listed column names together.
    ''' </summary>
    Private Shared Function Encoding(row As Row) As Object()
        Return {row.Cells("ColumnEncoding").Value, row.Cells("EncodedColumnNames").Value}
    End Function

    <Fact>
    Public Sub EncodingInfoClassifiesTheStringCellsOfEachRow()
        Dim columns = {"Name", "Tag", "Code"}
        ' Name "AB" is letters only and is the one column listed. The purely numeric "12" and "3"
        ' leave the row Alphabetic without being named.
        Dim alphabetic = AddRow(columns, "AB", "12", "3")
        ' With Name empty, only digits remain, so the row is Numeric and no column name is
        ' written.
        Dim numeric = AddRow(columns, Nothing, "12", "3")
        Dim mixed = AddRow(columns, "A1", Nothing, Nothing)
        Dim tool As New toolAddEncodingInfo
        tool.Apply(New ModelView(_model))
        ' Running the tool twice checks that a second pass neither adds columns nor changes the
        ' results; the count stays at 5.
        tool.Apply(New ModelView(_model))

        Assert.Equal(New Object() {"Alphabetic", "Name"}, Encoding(alphabetic))
        Assert.Equal(New Object() {"Numeric", Nothing}, Encoding(numeric))
        Assert.Equal(New Object() {"Mixed", "Name"}, Encoding(mixed))
        Assert.Equal(5, _table.Columns.Count)
        ' The ColumnEncoding column also carries the "CCI-02" classification.
        Assert.True(_table.Columns("ColumnEncoding").Classifications.Contains("CCI-02"))
    End Sub

    <Fact>
    Public Sub MixedWinsAndAlphabeticOutranksNumeric()
        Dim columns = {"Name", "Tag", "Code"}
        ' An alphabetic cell outranks a numeric one wherever it sits: "AB" in Tag makes the row
        ' Alphabetic, and Tag is the only listed column.
        Dim numericFirst = AddRow(columns, "12", "AB", "3")
        ' Once a mixed cell such as "A1" is seen, the row is Mixed. The listed names cover both
        ' alphabetic and mixed columns in column order, joined by a comma and a space, so "AB" and
        ' "A1" give "Name, Tag".
        Dim mixedSecond = AddRow(columns, "AB", "A1", "12")
        ' With the mixed cell first and the alphabetic one after it, the result is the same, so
        ' the order in which the kinds appear does not change the outcome.
        Dim mixedFirst = AddRow(columns, "A1", "AB", Nothing)
        Call New toolAddEncodingInfo().Apply(New ModelView(_model))

        Assert.Equal(New Object() {"Alphabetic", "Tag"}, Encoding(numericFirst))
        Assert.Equal(New Object() {"Mixed", "Name, Tag"}, Encoding(mixedSecond))
        Assert.Equal(New Object() {"Mixed", "Name, Tag"}, Encoding(mixedFirst))
    End Sub

    <Fact>
    Public Sub CombinerJoinsTheSourceValuesIntoTheTarget()
        Dim columns = {"Material", "NetVolume", "Target"}
        Dim complete = AddRow(columns, "Concrete", "2.5", Nothing)
        Dim incomplete = AddRow(columns, "Brick", Nothing, "kept")
        Dim tool As New toolCombiner
        ' The configuration is one semicolon-separated string: the table, the target column, then
        ' the source columns. The table is written "walls" here and still matches the table
        ' "Walls".
        tool.Configuration.Add("UDW_CONFIGURATION", "walls;Target;Material;NetVolume")
        tool.Apply(New ModelView(_model))

        ' Source values are joined with one space in the configured order, so "Concrete" and "2.5"
        ' give "Concrete 2.5".
        Assert.Equal("Concrete 2.5", complete.Cells("Target").Value)
        ' A row that lacks any source value is skipped, so its target keeps "kept".
        Assert.Equal("kept", incomplete.Cells("Target").Value)
        Assert.Empty(Application.ReportedErrors)
    End Sub

    <Fact>
    Public Sub CombinerReportsAnUnknownColumnAndChangesNothing()
        ' This table gets only Material and Target, so Thickness in the configuration names no
        ' column.
        Dim row = AddRow({"Material", "Target"}, "Concrete", "kept")
        Dim tool As New toolCombiner
        tool.Configuration.Add("UDW_CONFIGURATION", "Walls;Target;Material;Thickness")
        tool.Apply(New ModelView(_model))

        ' The unknown column stops the whole tool. It reports one error naming both the column and
        ' the table, and writes no row, as the kept target shows.
        Assert.Equal({"Tools Combiner: column 'Thickness' is not found in table 'Walls'."}, Application.ReportedErrors)
        Assert.Equal("kept", row.Cells("Target").Value)
    End Sub

    <Fact>
    Public Sub ReferenceListHelperWritesBackTheUnmarkedReferences()
        Dim column = _table.Columns.Add(_model.Cube.Identities.Add("Items", "Items"), ColumnType.Reference)
        Dim a = _table.Rows.Add(), b = _table.Rows.Add(), c = _table.Rows.Add()
        ' Row a's cell lists all three rows; rows b and c have no value in this column.
        a.Cells.Add(column.Key, New ReferenceValueList From {a.Reference, b.Reference, c.Reference})
        ' The same steps run for a row that has a list and for one that has none: load, mark b,
        ' write back.
        For Each row In {a, b}
            Dim helper As New RemoveFromReferenceValueListHelper(row, column)
            helper.LoadReferenceValues()
            helper.MarkReference(b)
            helper.WriteBackReferences()
        Next

        ' For a, marking b removes it, and the write-back leaves a and c in their order.
        Assert.Equal({a.Reference, c.Reference}, DirectCast(a.Cells(column.Key).Value, ReferenceValueList))
        ' For b, which had no list, the write-back still stores a list, and that list is empty;
        ' Assert.Empty would fail on Nothing.
        Assert.Empty(DirectCast(b.Cells(column.Key).Value, ReferenceValueList))
    End Sub

End Class
