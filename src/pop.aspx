<%@ Page %>
<%@ Register TagPrefix="samm" TagName="cambiarEstado" Src="cambiarEstado.ascx" %>
<html>
<body>
    <form runat="server"><samm:cambiarEstado ID="ctl_cambiarEstado" runat="server" /></form>
</body>
</html>
