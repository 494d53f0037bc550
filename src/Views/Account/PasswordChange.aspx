<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">パスワード変更</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>パスワード変更</h2>
<% Using Html.BeginForm()%>
<%: Html.ValidationSummary() %>
<p>オペレータID <%: Html.TextBox("operator_id", ViewData("operator_id_value"))%></p>
<p>旧パスワード <%: Html.Password("old_password")%></p>
<p>新パスワード <%: Html.Password("new_password")%></p>
<p>新パスワード(確認) <%: Html.Password("new_password2")%></p>
<input type="submit" name="button" value="確認" />
<input type="submit" name="button" value="戻る" />
<% End Using%>
</asp:Content>
