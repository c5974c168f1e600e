<%@ WebService Language="vb" CodeBehind="UL_DepPayment.asmx.vb" Class="WELNONO.UL_DepPayment" %>
