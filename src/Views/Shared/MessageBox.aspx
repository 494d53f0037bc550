<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server"><%: ViewData("MessageBoxTitle") %></asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2><%: ViewData("MessageBoxTitle") %></h2>
<% Using Html.BeginForm()%>
<p><%: ViewData("MessageBoxMessage") %></p>
<input type="submit" name="button" value="OK" />
<% End Using%>
</asp:Content>
