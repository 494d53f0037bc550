<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">バージョン情報</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>バージョン情報</h2>
<p>会議室予約システム <%: GetType(MeetingRoom.MvcApplication).Assembly.GetName().Version.ToString() %></p>
</asp:Content>
