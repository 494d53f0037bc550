<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">ユーザの新規登録</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>ユーザの新規登録</h2>
<% Using Html.BeginForm()%>
<%: Html.ValidationSummary() %>
<p>オペレータID <%: Html.TextBox("operator_id", ViewData("operator_id_value"))%></p>
<p>オペレータ名 <%: Html.TextBox("operator_name", ViewData("operator_name_value"))%></p>
<p>パスワード <%: Html.Password("password")%></p>
<p>パスワード(確認) <%: Html.Password("password2")%></p>
<input type="submit" name="button" value="確認" />
<input type="submit" name="button" value="戻る" />
<% End Using%>
</asp:Content>
