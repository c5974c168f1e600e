<%@ WebService Language="vb" Class="WELNONO.UL_AccountEnquiry" %>
