<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">パスワードの再設定</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>パスワードの再設定</h2>
<% Using Html.BeginForm()%>
<%: Html.ValidationSummary() %>
<p>オペレータID <%: ViewData("operator_id") %></p>
<p>パスワード <%: Html.Password("password")%></p>
<p>パスワード(確認) <%: Html.Password("password2")%></p>
<input type="submit" name="button" value="確認" />
<input type="submit" name="button" value="戻る" />
<% End Using%>
</asp:Content>
