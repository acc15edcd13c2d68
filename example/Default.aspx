<%@ Page Inherits="Ejemplo._Default" AutoEventWireup="false" %>
<!DOCTYPE html>
<html>
<head>
    <title>Cuestionario</title>
</head>
<body>
    <form id="formCuestionario" runat="server">
        <asp:Literal ID="litPreguntas" runat="server" EnableViewState="false" />
    </form>
</body>
</html>
