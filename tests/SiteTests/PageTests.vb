''' <summary>
''' Tests the site's pages end to end by fetching or posting them through the Site module and
''' comparing the rows that GridRows extracts with expected rows. Expected rows are either literals
''' or rebuilt from the same dataset.xml the page reads. Postback tests chain calls: each posts the
''' fields of the page text returned by the previous call, so the order of steps carries the grid's
''' state.
''' </summary>
Public Class PageTests

    '--- The header, the file's rows and the summary rows that webForm3 and webForm4 show for Sample01.
    Private Shared Function SummaryGrid() As List(Of String)
        Dim table As DataTable = DataFile("Sample01").Tables("EAF1_MG_GL")
        Dim rows As New List(Of String) From {"STOP_DATE_FILTER|YIELD|PRODUCTIVITY"}
        Dim yields As New List(Of Double)
        For Each row As DataRow In table.Rows
            rows.Add(row("STOP_DATE_FILTER") & "|" & row("YIELD") & "|" & row("PRODUCTIVITY"))
            ' The XML yields arrive as text, so they are parsed with the invariant culture to read
            ' a decimal point whatever the machine's locale.
            yields.Add(Double.Parse(row("YIELD"), CultureInfo.InvariantCulture))
        Next
        Dim mean As Double = yields.Average()
        ' This is the sample standard deviation, rounded to two places: squared differences from
        ' the mean are summed and divided by n - 1. For yields 1, 2 and 3, the mean is 2 and the
        ' result is sqrt(2 / 2) = 1.
        Dim deviation As Double = Math.Round(Math.Sqrt(yields.Sum(Function(y) (y - mean) ^ 2) / (yields.Count - 1)), 2)
        ' The count appears under both the YIELD and the PRODUCTIVITY column.
        rows.Add("Count:|" & yields.Count & "|" & yields.Count)
        rows.Add("Custom1:|" & deviation.ToString(CultureInfo.InvariantCulture) & "|")
        rows.Add("Custom2:|some value|")
        Return rows
    End Function

    <Fact>
    Public Sub Sample06_OpensEmptyWithAddNewRow()
        Assert.Equal({"DetailID|FromDate|GoalValue|Delete", "||"}, GridRows(GetPage("Sample06.aspx")))
    End Sub

    <Fact>
    Public Sub Sample06_AddsEditsAndDeletesRowsAcrossPostbacks()
        Dim page As String = GetPage("Sample06.aspx")
        ' The named fields replace the add-new row's inputs, so each post adds a row while a fresh
        ' empty row stays last as "||".
        page = PostBack("Sample06.aspx", page, "oGrid$a$DetailID", "1", "oGrid$a$FromDate", "2026-01-05", "oGrid$a$GoalValue", "1.5")
        page = PostBack("Sample06.aspx", page, "oGrid$a$DetailID", "2", "oGrid$a$GoalValue", "7")
        Assert.Equal({"DetailID|FromDate|GoalValue|Delete", "1|01/05/2026 00:00:00|1.5", "2||7", "||"}, GridRows(page))

        ' The edit is made in the page text because PostBack resends the values it finds in the
        ' rendered inputs. Changing row 1's rendered GoalValue acts as typing over it.
        page = PostBack("Sample06.aspx", page.Replace("name=""oGrid$c$1$GoalValue"" value=""1.5""", "name=""oGrid$c$1$GoalValue"" value=""3.25"""))
        Assert.Equal({"DetailID|FromDate|GoalValue|Delete", "1|01/05/2026 00:00:00|3.25", "2||7", "||"}, GridRows(page))

        ' After this post the row with DetailID 2 is gone, and row 1 keeps its edit.
        page = PostBack("Sample06.aspx", page, "oGrid$d", "2")
        Assert.Equal({"DetailID|FromDate|GoalValue|Delete", "1|01/05/2026 00:00:00|3.25", "||"}, GridRows(page))

        '--- the add-new row left empty adds nothing
        page = PostBack("Sample06.aspx", page, "oGrid$u", "Update")
        Assert.Equal({"DetailID|FromDate|GoalValue|Delete", "1|01/05/2026 00:00:00|3.25", "||"}, GridRows(page))
    End Sub

    <Fact>
    Public Sub WebForm3_ShowsFileRowsWithSummaries()
        Dim page As String = GetPage("webForm3.aspx")
        Assert.Equal(SummaryGrid(), GridRows(page))
        Assert.Contains("<table id=""oGrid"" class=""RubberBlack"">", page)
        Assert.Contains("<th style=""width:150px;"">YIELD</th>", page)
    End Sub

    <Fact>
    Public Sub WebForm4_TogglePostbackKeepsColumnsAndSummariesButNoRows()
        Dim page As String = GetPage("webForm4.aspx")
        Assert.Equal(SummaryGrid(), GridRows(page))

        page = PostBack("webForm4.aspx", page, "btnToggle", "Toggle")
        '--- with no rows the mean is NaN, but the page divides the squared deviations (none) by n - 1 = -1,
        '--- so Custom1 is the square root of -0, shown as 0
        Assert.Equal({"STOP_DATE_FILTER|YIELD|PRODUCTIVITY", "Count:|0|0", "Custom1:|0|", "Custom2:|some value|"}, GridRows(page))
        Assert.Contains("<table id=""oGrid"" class=""RubberBlack"">", page)
        Assert.Contains("<th style=""width:150px;"">YIELD</th>", page)
        Assert.Contains("<input type=""submit"" name=""btnToggle"" value=""Toggle""", page)
    End Sub

    <Fact>
    Public Sub WebForm5_NestsEachRowsChildrenBeneathIt()
        Dim data As DataSet = DataFile("Sample05")
        Dim expected As New List(Of String)
        AddBand(expected, data.Tables("EAF1_MG_GL").Select())
        Assert.Equal(expected, GridRows(GetPage("webForm5.aspx")))
    End Sub

    '--- A band's header and rows, each row followed by the child band of each of its relations.
    Private Shared Sub AddBand(ByVal rows As List(Of String), ByVal band As DataRow())
        ' Hidden columns are left out of both the header and the cells, matching what the page
        ' shows.
        Dim columns = band(0).Table.Columns.Cast(Of DataColumn)().Where(Function(c) c.ColumnMapping <> MappingType.Hidden).ToList()
        rows.Add(String.Join("|", columns.Select(Function(c) c.ColumnName)))
        For Each row As DataRow In band
            rows.Add(String.Join("|", columns.Select(Function(c) row(c).ToString())))
            ' Bands are built depth first, so each row's children follow it directly, before its
            ' next sibling, in the page order that GridRows reads. A row without children adds no
            ' header.
            For Each relation As DataRelation In row.Table.ChildRelations
                Dim children As DataRow() = row.GetChildRows(relation)
                If children.Length > 0 Then AddBand(rows, children)
            Next
        Next
    End Sub

End Class
