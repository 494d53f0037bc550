<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">メンテナンス中</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>メンテナンス中</h2>
<p>ただいまメンテナンス中です。しばらくしてから再度アクセスしてください。</p>
<p><%: Html.ActionLink("ポータルへ", "Index", "Home")%></p>
</asp:Content>
