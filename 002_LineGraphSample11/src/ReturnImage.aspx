<%@ Page Language="C#" AutoEventWireup="false" Inherits="LineGraphSample11.ReturnImage" %>
