<%@ Application Inherits="PdaData.Global" Language="C#" %>
