<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">ビル・会議室メンテナンス</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>ビル・会議室メンテナンス</h2>
<ul>
    <li><%: Html.ActionLink("ビル一覧", "ListBuilding", "Home")%></li>
    <li><%: Html.ActionLink("会議室一覧", "ListRoom", "Home")%></li>
</ul>
</asp:Content>
