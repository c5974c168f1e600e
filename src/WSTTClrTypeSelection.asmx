<%@ WebService Language="vb" CodeBehind="WSTTClrTypeSelection.asmx.vb" Class="WELNONO.WSTTClrTypeSelection" %>
