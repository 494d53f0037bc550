<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">ビルの新規登録確認</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>ビルの新規登録確認</h2>
<% Using Html.BeginForm()%>
<p>ビル名 <%= ViewData("building") %></p>
<p>無効 <%: If(ViewData("disabled"), "はい", "いいえ") %></p>
<input type="submit" name="button" value="保存" />
<input type="submit" name="button" value="戻る" />
<% End Using%>
</asp:Content>
