<%@ Application Codebehind="Global.asax.vb" Inherits="MeetingRoom.MvcApplication" Language="VB" %>
