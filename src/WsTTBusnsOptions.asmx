<%@ WebService Language="vb" CodeBehind="WsTTBusnsOptions.asmx.vb" Class="WELNONO.WsTTBusnsOptions" %>
