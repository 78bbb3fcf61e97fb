#Region "Imports statements"
Imports System.Web.UI
Imports Infragistics.Web.UI.GridControls
#End Region

Partial Class Sample06
    Inherits System.Web.UI.Page

#Region "Page Events"

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
	End Sub

#End Region

#Region "Grid Events"

	Private Sub oGrid_Init(ByVal sender As Object, ByVal e As EventArgs) Handles oGrid.Init
		' The table is built and bound only on the first request; on postbacks the rows come from
		' the grid's data view state enabled below, not from a new data source.
		If Not Page.IsPostBack Then
			'--- Define cost details data table 
			Dim dtCostDetails As New DataTable("CostDetails")

			'--- Create the columns of the table
			dtCostDetails.Columns.Add("DetailID", GetType(Long))
			dtCostDetails.Columns.Add("FromDate", GetType(DateTime))
			dtCostDetails.Columns.Add("GoalValue", GetType(Double))

			'--- Create a dataset and add the cost details data table
			Dim ds As New DataSet()

			ds.Tables.Add(dtCostDetails)
			'--- Set the source of the data for the grid and bind it 
			oGrid.DataSource = ds
			' The table has no rows, so the grid opens empty apart from the add-new row at the
			' bottom.
			oGrid.DataBind()
		End If

		'--- Define main properties of the grid 
		oGrid.EnableAjax = True
		oGrid.EnableAjaxViewState = False
		oGrid.AutoGenerateBands = True
		oGrid.AutoGenerateColumns = True
		oGrid.EnableDataViewState = True
		oGrid.InitialDataBindDepth = 0
		oGrid.StyleSetName = "RubberBlack"

	End Sub

	Private Sub oGrid_InitializeBand(ByVal sender As Object, ByVal e As BandEventArgs) Handles oGrid.InitializeBand
		e.Band.Behaviors.CreateBehavior(Of Activation)()
		e.Band.Behaviors.Activation.Enabled = True

		'--- Enable the editing 
		e.Band.Behaviors.CreateBehavior(Of EditingCore)()
		e.Band.Behaviors.EditingCore.EnableInheritance = True

		'--- Support the adition of rows 
		e.Band.Behaviors.EditingCore.Behaviors.CreateBehavior(Of RowAdding)()
		e.Band.Behaviors.EditingCore.Behaviors.RowAdding.Enabled = True
		e.Band.Behaviors.EditingCore.Behaviors.RowAdding.Alignment = AddNewRowAlignment.Bottom
		e.Band.Behaviors.EditingCore.Behaviors.RowAdding.EnableInheritance = True

		'--- Modify the edit mode of the rows
		e.Band.Behaviors.EditingCore.Behaviors.RowAdding.EditModeActions.EnableF2 = True
		e.Band.Behaviors.EditingCore.Behaviors.RowAdding.EditModeActions.EnableOnActive = True
		e.Band.Behaviors.EditingCore.Behaviors.RowAdding.EditModeActions.EnableOnKeyPress = True

		'--- Support the deleting of rows 
		e.Band.Behaviors.EditingCore.Behaviors.CreateBehavior(Of RowDeleting)()
		e.Band.Behaviors.EditingCore.Behaviors.RowDeleting.Enabled = True
		e.Band.Behaviors.EditingCore.Behaviors.RowDeleting.EnableInheritance = True

		'--- Support the modification of cells
		e.Band.Behaviors.EditingCore.Behaviors.CreateBehavior(Of CellEditing)()
		e.Band.Behaviors.EditingCore.Behaviors.CellEditing.Enabled = True
		e.Band.Behaviors.EditingCore.Behaviors.CellEditing.EnableInheritance = True

		'--- Modify the edit mode of the cells
		e.Band.Behaviors.EditingCore.Behaviors.CellEditing.EditModeActions.EnableF2 = True
		e.Band.Behaviors.EditingCore.Behaviors.CellEditing.EditModeActions.EnableOnActive = True
		e.Band.Behaviors.EditingCore.Behaviors.CellEditing.EditModeActions.EnableOnKeyPress = True

		' Must match the DataTable name "CostDetails" given when the table is created.
		e.Band.DataMember = "CostDetails"
		' Must name an existing column; DetailID is the key that identifies rows for editing and
		' deleting.
		e.Band.DataKeyFields = "DetailID"

		' Applies the behaviors created above to the band.
		oGrid.RefreshBehaviors()
	End Sub


#End Region

End Class
