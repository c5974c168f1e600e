<%@ WebService Language="vb" CodeBehind="WSMultiDDIssuance.asmx.vb" Class="WELNONO.WSMultiDDIssuance" %>
