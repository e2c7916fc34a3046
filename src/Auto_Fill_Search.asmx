<%@ WebService Language="vb" CodeBehind="Auto_Fill_Search.asmx.vb" Class="CALRIVEX.Auto_Fill_Search" %>
