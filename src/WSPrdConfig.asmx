<%@ WebService Language="vb" CodeBehind="WSPrdConfig.asmx.vb" Class="WELNONO.WSPrdConfig" %>
