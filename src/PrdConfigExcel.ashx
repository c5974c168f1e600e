<%@ WebHandler Language="vb" CodeBehind="PrdConfigExcel.ashx.vb" Class="WELNONO.PrdConfigExcel" %>
