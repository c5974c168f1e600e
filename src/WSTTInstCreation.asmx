<%@ WebService Language="vb" CodeBehind="WSTTInstCreation.asmx.vb" Class="WELNONO.WSTTInstCreation" %>
