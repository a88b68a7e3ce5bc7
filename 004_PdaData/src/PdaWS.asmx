<%@ WebService Language="C#" Class="PdaData.PdaWS" %>
