<%@ Page Language="VB" MasterPageFile="~/Views/Shared/Site.Master" Inherits="System.Web.Mvc.ViewPage" %>
<asp:Content ID="Title" ContentPlaceHolderID="TitleContent" runat="server">会議室予約</asp:Content>
<asp:Content ID="Main" ContentPlaceHolderID="MainContent" runat="server">
<h2>会議室予約</h2>
<% Using Html.BeginForm("ReservationRoom", "Home")%>
<%: Html.ValidationSummary() %>
<input type="hidden" id="hdPostBack" name="hdPostBack" value="" />
<p>ビル <%: Html.DropDownList("building", Nothing, New With {.onchange = "document.getElementById('hdPostBack').value='building';this.form.submit();"})%></p>
<p>会議室 <%: Html.DropDownList("room", Nothing, New With {.onchange = "document.getElementById('hdPostBack').value='room';this.form.submit();"})%></p>
<p>コメント <span id="comment"><%= ViewData("comment") %></span></p>
<p>予約者 <%: Html.TextBox("person", ViewData("person_value"))%></p>
<p>予約日付 <%: Html.TextBox("reserve_date", ViewData("reserve_date_value"))%> (yyyy/MM/dd)</p>
<p>予約時間 <%: Html.DropDownList("reserve_time_start")%> - <%: Html.DropDownList("reserve_time_end")%></p>
<input type="submit" name="button" value="確認" />
<% End Using%>
</asp:Content>
