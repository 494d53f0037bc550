<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage(Of System.Web.Mvc.HandleErrorInfo)" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">エラー</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>エラー</h2>
<p>処理中にエラーが発生しました。</p>
<p><%: Html.ActionLink("ポータルへ", "Index", "Home")%></p>
</asp:Content>
