<%@ WebService Language="C#" CodeBehind="GuarDataService.asmx.cs" Class="Lorvavex.GuarDataWS.GuarDataService" %>
