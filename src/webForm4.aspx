<%@ Page AutoEventWireup="false" Inherits="IGSamples.WebForm4" %>
<%@ Register Assembly="GridControls" Namespace="Infragistics.Web.UI.GridControls" TagPrefix="ig" %>
<!DOCTYPE html>
<html>
<head><title>webForm4</title></head>
<body>
  <form runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <ig:WebHierarchicalDataGrid ID="oGrid" runat="server" />
    <asp:Button ID="btnToggle" runat="server" Text="Toggle" />
  </form>
</body>
</html>
