<%@ WebService Language="vb" CodeBehind="WSMICR.asmx.vb" Class="WELNONO.WSMICR" %>
