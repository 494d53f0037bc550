<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">ユーザの新規登録確認</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>ユーザの新規登録確認</h2>
<% Using Html.BeginForm()%>
<p>オペレータID <%: ViewData("operator_id") %></p>
<p>オペレータ名 <%: ViewData("operator_name") %></p>
<p>パスワード <%: ViewData("password") %></p>
<input type="submit" name="button" value="保存" />
<input type="submit" name="button" value="戻る" />
<% End Using%>
</asp:Content>
