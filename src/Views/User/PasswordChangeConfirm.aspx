<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">パスワードの再設定確認</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>パスワードの再設定確認</h2>
<% Using Html.BeginForm()%>
<p>オペレータID <%: ViewData("operator_id") %></p>
<p>パスワード <%: ViewData("password") %></p>
<input type="submit" name="button" value="保存" />
<input type="submit" name="button" value="戻る" />
<% End Using%>
</asp:Content>
