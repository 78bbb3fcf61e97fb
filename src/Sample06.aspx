<%@ Page AutoEventWireup="false" Inherits="IGSamples.Sample06" %>
<%@ Register Assembly="GridControls" Namespace="Infragistics.Web.UI.GridControls" TagPrefix="ig" %>
<!DOCTYPE html>
<html>
<head><title>Sample06</title></head>
<body>
  <form runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <ig:WebHierarchicalDataGrid ID="oGrid" runat="server" />
  </form>
</body>
</html>
