Imports System.Data
Imports Infragistics.Web.UI.GridControls

Partial Class WebForm5
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' There is no postback check here, so the file is read and bound on every request. All tables
    ''' and relations stay in the DataSet.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        '
        '   TEST CODE TO LOAD DATA SETS INTO GRID
        '   DATA FILE IS CLOSED - NOT RUNTIME READ WRITE
        '
        Dim dsTest As DataSet = New DataSet
        dsTest.ReadXml(MapPath(Request.ApplicationPath) & "\Sample05\dataset.xml")

        Me.oGrid.DataSource = dsTest
        Me.oGrid.DataMember = "EAF1_MG_GL"

    End Sub

    Private Sub oGrid_ContainerGridDataBinding(sender As Object, e As Infragistics.Web.UI.GridControls.DataBindingEventArgs) Handles oGrid.ContainerGridDataBinding

    End Sub
  
  
   
    ''' <summary>
    ''' There is no postback check here either, so the style and column width are applied on every
    ''' request.
    ''' </summary>
    Private Sub oGrid_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles oGrid.Init
        '
        '   STYLE THE GRID AND DO ANY OTHER STUFF - NEED THE INIT() FIRE BEFOR AUTOGENERATE BANDS
        '
        oGrid.StyleSetName = "RubberBlack"
        oGrid.DefaultColumnWidth = Unit.Pixel(100)
    End Sub

    '
    ' ALL INITIALIZE BAND IS FOR AUTOGENERATION SEQUENCE
    '
    Private Sub oGrid_InitializeBand(ByVal sender As Object, ByVal e As Infragistics.Web.UI.GridControls.BandEventArgs) Handles oGrid.InitializeBand

    End Sub

    Private Sub oGrid_InitializeRow(sender As Object, e As RowEventArgs) Handles oGrid.InitializeRow

    End Sub
End Class
