<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage(Of MeetingRoom.EditUserData)" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">ユーザの編集</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>ユーザの編集</h2>
<% Using Html.BeginForm()%>
<%: Html.ValidationSummary() %>
<p>オペレータID <%: ViewData("operator_id_value") %></p>
<p>オペレータ名 <%: Html.TextBox("operator_name", ViewData("operator_name_value"))%></p>
<p><%: Html.CheckBox("disabled", Model.DISABLED)%> 無効</p>
<p><%: Html.CheckBox("lock", Model.LOCK)%> ロック</p>
<input type="submit" name="button" value="確認" />
<input type="submit" name="button" value="戻る" />
<% End Using%>
</asp:Content>
