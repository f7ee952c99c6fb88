<%@ Control AutoEventWireup="false" Inherits="samm_componentes.controles_doc_pop_cambiarEstado" %>
<script type="text/javascript" src="cambiarEstado.js"></script>
<asp:Panel ID="pnl_color" runat="server">
    <table>
        <tr><td>Estado <asp:DropDownList ID="drp_estados" runat="server" />
            <asp:Label ID="lbl_avisoOrden" runat="server" Text="El estado elegido es anterior al actual" />
            <asp:Label ID="lbl_error" runat="server" Visible="false" /></td></tr>
        <tr><td><asp:Label ID="lbl_descripcion" runat="server" /></td></tr>
        <tr id="tr_motivo" runat="server" style="display:none"><td>Motivo <select id="drp_motivos" runat="server"></select>
            <asp:RequiredFieldValidator ID="rfv_motivoObligatorio" runat="server" ControlToValidate="drp_motivos" Enabled="false" Text="*" /></td></tr>
        <tr><td>Notas <asp:TextBox ID="txt_notas" runat="server" TextMode="MultiLine" />
            <asp:RequiredFieldValidator ID="rfv_notas" runat="server" ControlToValidate="txt_notas" Enabled="false" Text="*" /></td></tr>
        <tr id="tr_trm" runat="server" style="display:none"><td>TRM <asp:TextBox ID="txt_trm" runat="server" /></td></tr>
        <tr id="tr_cancelaPadre" runat="server" style="display:none"><td>Cancelar el documento padre</td></tr>
        <tr id="tr_visita" runat="server" style="display:none"><td>Cancelar la visita fija</td></tr>
        <tr id="tr_alquiler" runat="server" style="display:none"><td>Cancelar el alquiler</td></tr>
        <tr id="tr_remisionALQ" runat="server" style="display:none"><td>Remisión del alquiler</td></tr>
        <tr><td>Imprimir <asp:CheckBoxList ID="cbl_impresion" runat="server" /></td></tr>
    </table>
</asp:Panel>
<div style="display:none">
    <asp:DropDownList ID="drp_total" runat="server" /><asp:DropDownList ID="drp_colores" runat="server" /><asp:DropDownList ID="drp_orden" runat="server" />
    <asp:DropDownList ID="drp_descripcion" runat="server" /><asp:DropDownList ID="drp_inventario" runat="server" />
    <asp:HiddenField ID="hdd_motivoSeleccionado" runat="server" />
</div>
