<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">ユーザの編集確認</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>ユーザの編集確認</h2>
<% Using Html.BeginForm()%>
<p>オペレータID <%: ViewData("operator_id") %></p>
<p>オペレータ名 <%: ViewData("operator_name") %></p>
<p>無効 <%: If(ViewData("disabled"), "はい", "いいえ") %></p>
<p>ロック <%: If(ViewData("lock"), "はい", "いいえ") %></p>
<input type="submit" name="button" value="保存" />
<input type="submit" name="button" value="戻る" />
<% End Using%>
</asp:Content>
