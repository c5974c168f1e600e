<%@ WebService Language="vb" CodeBehind="OWClrEntry.asmx.vb" Class="WELNONO.OWClrEntry" %>
