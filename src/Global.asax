<%@ Application Language="vb" Inherits="WELNONO.Global_asax" %>
