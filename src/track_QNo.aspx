<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="track_QNo.aspx.vb" Inherits="CydaVel.track_QNo" %>
<%-- C#: Mono has no VB compiler for markup, and this markup holds no code. --%>
<form id="form1" runat="server">
    <asp:Label ID="Label1" runat="server" /><br />
    <asp:Label ID="Label2" runat="server" /><br />
    <asp:Label ID="Label3" runat="server" />
</form>
