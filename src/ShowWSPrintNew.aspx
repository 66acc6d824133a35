<%-- Language="C#": Debian's Mono has no VB page compiler; the markup holds no code, the VB code-behind is built into bin/. --%>
<%@ Page Language="C#" AutoEventWireup="false" Inherits="Fennoren.Bill.Transaction.ShowWSPrintNew" %>
<%@ Register Assembly="DevExpressStandIn" Namespace="DevExpress.XtraReports.Web" TagPrefix="dxxr" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
    <title>Wholesale Bill</title>
    <link id="style" runat="server" rel="stylesheet" type="text/css" href="ShowWSPrintNew.css" />
</head>
<body>
    <form id="form1" runat="server">
        <span id="lblErrorMsg" runat="server" class="error" visible="false"></span>
        <dxxr:ReportToolbar ID="rptToolbarTop" runat="server" />
        <dxxr:ReportViewer ID="rptViewer" runat="server" />
        <dxxr:ReportToolbar ID="rptToolbarBottom" runat="server" />
        <input type="hidden" id="hdnPrintInfo" runat="server" />
    </form>
</body>
</html>
