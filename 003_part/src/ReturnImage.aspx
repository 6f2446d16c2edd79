<%@ Page Language="C#" AutoEventWireup="false" Inherits="ReturnImage" %>
