<%@ Application Language="C#" Inherits="LineGraphSample11.Global" %>
