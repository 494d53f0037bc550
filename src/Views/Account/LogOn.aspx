<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">ログオン</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>ログオン</h2>
<% Using Html.BeginForm()%>
<%: Html.ValidationSummary() %>
<p>オペレータID <%: Html.TextBox("operator_id")%></p>
<p>パスワード <%: Html.Password("password")%></p>
<input type="submit" name="button" value="ログオン" />
<p><%: Html.ActionLink("パスワード変更", "PasswordChange", "Account")%></p>
<% End Using%>
</asp:Content>
