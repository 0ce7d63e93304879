<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="ErrorForm.aspx.vb" Inherits="ErrorForm" %>
<!DOCTYPE html>
<html>
<head><title>Error</title></head>
<body><p id="lblMessage" runat="server"></p></body>
</html>
