<%@ Page %>
<%@ Register TagPrefix="samm" TagName="cambiarEstado" Src="cambiarEstado.ascx" %>
<html>
<head><meta charset="utf-8" /></head>
<body>
    <form runat="server"><samm:cambiarEstado ID="ctl_cambiarEstado" runat="server" /></form>
</body>
</html>
