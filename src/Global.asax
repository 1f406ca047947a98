<%@ Application Language="VB" Inherits="Global_asax" %>
