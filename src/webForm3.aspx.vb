Imports System.Data
Imports Infragistics.Web.UI.GridControls


Partial Class WebForm3
    Inherits System.Web.UI.Page


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Me.DesignMode = True Then Exit Sub
        ' Data and columns are set only on the first request.
        If Page.IsPostBack = True Then Exit Sub
        '
        '   TEST CODE TO LOAD DATA SETS INTO GRID
        '   DATA FILE IS CLOSED - NOT RUNTIME READ WRITE
        '
        Dim dsTest As DataSet = New DataSet
        ' Relations and the second table's constraints must be cleared before RemoveAt, because a
        ' DataSet will not remove a table that is still tied to a relation or constraint. The file
        ' must hold at least two tables, or Tables(1) fails.
        dsTest.ReadXml(MapPath(Request.ApplicationPath) & "\Sample01\dataset.xml")
        dsTest.Relations.Clear()
        dsTest.Tables(1).Constraints.Clear()
        dsTest.Tables.RemoveAt(1)

        ''Bind grid - first cleansing actions
        oGrid.AutoGenerateBands = False
        ' Only the three fields below are shown. Their keys must match the keys used by the
        ' summaries and by FindItemByKey.
        oGrid.AutoGenerateColumns = False

        Dim oColumnAdd As BoundDataField = New BoundDataField
        oColumnAdd.DataFieldName = "STOP_DATE_FILTER"
        oColumnAdd.Key = "STOP_DATE_FILTER"
        oColumnAdd.Header.Text = "STOP_DATE_FILTER"
        oGrid.Columns.Add(oColumnAdd)
        oColumnAdd = New BoundDataField
        oColumnAdd.DataFieldName = "YIELD"
        oColumnAdd.Key = "YIELD"
        oColumnAdd.Header.Text = "YIELD"
        oGrid.Columns.Add(oColumnAdd)
        oColumnAdd = New BoundDataField
        oColumnAdd.DataFieldName = "PRODUCTIVITY"
        oColumnAdd.Key = "PRODUCTIVITY"
        oColumnAdd.Header.Text = "PRODUCTIVITY"
        oGrid.Columns.Add(oColumnAdd)

        Me.oGrid.DataSource = dsTest
        ' This must name a table in the file.
        Me.oGrid.DataMember = "EAF1_MG_GL"

    End Sub


    Private Function oGrid_CalculateCustomSummary(ByVal sender As Object, _
              ByVal e As CustomSummaryEventArgs) As Object Handles oGrid.CalculateCustomSummary
        Dim mean As Double
        Dim sum As Double
        Dim rowCount As Integer
        Dim row As GridRecord

        ' Each case name must match a CustomSummaryName set in AddCustomSummaries, or Nothing is
        ' returned.
        Select Case e.Summary.CustomSummaryName


            Case "Custom1"

                ' This is some BOGUS , throw away code!
                ' The intent is just to show how you can find which summary function that is triggering the summary
                ' calculation and the access the values in the grid for that particular column. Even from different bands.
                '
                ' Basically I am just calculation the STDEV.P(YIELD) using an decress structure.

                sum = 0
                rowCount = 0
                ' This always reads YIELD from the top-level rows, whichever column raised the
                ' summary, so YIELD and STOP_DATE_FILTER show the same figure.
                For Each row In oGrid.Rows
                    sum = sum + Convert.ToDouble(row.Items.FindItemByKey("YIELD").Value)
                    rowCount = rowCount + 1
                Next
                ' With no rows this is 0 divided by 0, which gives NaN for a Double.
                mean = sum / rowCount
                sum = 0
                For Each row In oGrid.Rows
                    sum = sum + ((mean - Convert.ToDouble(row.Items.FindItemByKey("YIELD").Value)) ^ 2)
                Next
                ' Dividing by n minus one gives the sample standard deviation. With a single row
                ' this is 0/0, and the result is NaN.
                rowCount = rowCount - 1
                sum = sum / (rowCount)
                ' Example: yields 2, 4 and 6 give a mean of 4 and squared deviations summing to 8,
                ' so 8/2 = 4 and the result is 2.00. Math.Round sends midpoints to the even digit.
                Return Math.Round(Math.Sqrt(sum), 2)

            Case "Custom2"

                ' Return back some customized results that the end users wants to display
                ' User end definition code goes here.

                Return "some value"
            Case Else
                ' Return default value back from function
                Return Nothing
        End Select


    End Function

    Private Sub oGrid_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles oGrid.Init
        '
        '   Style the grids
        '
        If Page.IsPostBack = True Then Exit Sub
        oGrid.StyleSetName = "RubberBlack"
        oGrid.DefaultColumnWidth = Unit.Pixel(150)
    End Sub

    '
    '   Custom Summary support code VB.Net
    '
    Private Sub oGrid_InitializeBand(ByVal sender As Object, ByVal e As BandEventArgs) Handles oGrid.InitializeBand
        If Me.DesignMode = True Then Exit Sub
        'the grid isOk to proceed with customization
        e.Band.Behaviors.CreateBehavior(Of SummaryRow)()
        '
        'Adding SummaryRows
        '
        e.Band.Behaviors.SummaryRow.EnableInheritance = True
        e.Band.Behaviors.SummaryRow.ShowSummariesButtons = False
        e.Band.Behaviors.SummaryRow.EmptyFooterText = ""
        e.Band.Behaviors.SummaryRow.FormatString = "{1}"
        AddSummaries(e.Band, "STOP_DATE_FILTER", {SummaryType.Count})
        AddSummaries(e.Band, "YIELD", {SummaryType.Count})
        AddSummaries(e.Band, "PRODUCTIVITY", {SummaryType.Count})

        '
        ' Add special summarues
        '
        AddCustomSummaries(e.Band, "YIELD")
        AddCustomSummaries(e.Band, "STOP_DATE_FILTER")

        '
        ' Add label attribs to the summary for STOP_DATE_FILTER column
        '
        Dim oSumStyle As SummaryRowSetting = New SummaryRowSetting
        oSumStyle.ColumnKey = "STOP_DATE_FILTER"
        oSumStyle.FormatString = "{0}:"
        e.Band.Behaviors.SummaryRow.ColumnSettings.Add(oSumStyle)

        '
        '   MUST BE DONE OUTSIDE OF THIS CALL BACK WHEN APPLYING PROGRAMMATICALLY
        oGrid.RefreshBehaviors()

    End Sub


    ''' <summary>
    ''' This reuses the column's existing summary entry, so each column keeps a single entry. Both
    ''' custom summaries are appended on every call, so calling twice for a column adds them twice.
    ''' </summary>
    Private Sub AddCustomSummaries(ByVal band As IBand, ByVal columnName As String)
        'get existing summary
        Dim summaryInfo As ColumnSummaryInfo = band.Behaviors.SummaryRow.ColumnSummaries(columnName)
        If summaryInfo Is Nothing Then
            'create a new summary for column if one does not exist
            summaryInfo = New ColumnSummaryInfo()
            summaryInfo.ColumnKey = columnName
            band.Behaviors.SummaryRow.ColumnSummaries.Add(summaryInfo)
        End If

        ''Custom1 Summary
        Dim summary As New Summary()
        summary.SummaryType = SummaryType.Custom
        summary.CustomSummaryName = "Custom1"
        summaryInfo.Summaries.Add(summary)

        ''Custom2 summary 
        summary = New Summary()
        summary.SummaryType = SummaryType.Custom
        summary.CustomSummaryName = "Custom2"
        summaryInfo.Summaries.Add(summary)

    End Sub

    Private Sub AddSummaries(ByVal band As IBand, ByVal columnName As String, ByVal summaries As SummaryType())
        Dim summaryInfo As ColumnSummaryInfo = band.Behaviors.SummaryRow.ColumnSummaries(columnName)
        If summaryInfo Is Nothing Then
            'create a new summary for column if one does not exist
            summaryInfo = New ColumnSummaryInfo()
            summaryInfo.ColumnKey = columnName
            band.Behaviors.SummaryRow.ColumnSummaries.Add(summaryInfo)
        End If
        ' Every type passed is appended, so a duplicate type shows twice.
        For Each summary As SummaryType In summaries
            summaryInfo.Summaries.Add(summary)
        Next
    End Sub

End Class
