<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">会議室の新規登録確認</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>会議室の新規登録確認</h2>
<% Using Html.BeginForm()%>
<p>会議室名 <%= ViewData("room") %></p>
<p>コメント <%= ViewData("comment") %></p>
<p>ビル <%= ViewData("building") %></p>
<p>予約可能時間帯 <%: ViewData("start_time") %>-<%: ViewData("end_time") %></p>
<p>無効 <%: If(ViewData("disabled"), "はい", "いいえ") %></p>
<input type="submit" name="button" value="保存" />
<input type="submit" name="button" value="戻る" />
<% End Using%>
</asp:Content>
