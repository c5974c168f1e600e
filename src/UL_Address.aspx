<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="UL_Address.aspx.vb" Inherits="WELNONO.UL_Address" %>
<%@ Register TagPrefix="tt" Namespace="TTtext.FRW" Assembly="WELNONO" %>
<!DOCTYPE html>
<html>
<head><title>WELNONO - Address</title></head>
<body>
    <form id="Form1" method="post" runat="server">
        <table id="TblAdd" runat="server">
            <tr><td><asp:Label id="LTXTAddType" runat="server" Text="Address Type" /></td><td><select id="CmbAddType"></select></td></tr>
            <tr><td><asp:Label id="LTxtaddress" runat="server" Text="Address" /></td><td><tt:TTtext id="Txtaddress" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTxtStreet" runat="server" Text="Street" /></td><td><tt:TTtext id="TxtStreet" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTxtarea" runat="server" Text="Area" /></td><td><tt:TTtext id="Txtarea" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTxtcity" runat="server" Text="City" /></td><td><tt:TTtext id="Txtcity" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTxtstate" runat="server" Text="State" /></td><td><tt:TTtext id="Txtstate" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTxtcountry" runat="server" Text="Country" /></td><td><tt:TTtext id="Txtcountry" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTxtpincode" runat="server" Text="Pin Code" /></td><td><tt:TTtext id="Txtpincode" runat="server" /><input id="TTFTXTPincode" type="button" value="..." runat="server" /></td></tr>
            <tr><td><asp:Label id="LTxtphno" runat="server" Text="Phone" /></td><td><tt:TTtext id="Txtphno" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTxtcellno" runat="server" Text="Mobile" /></td><td><tt:TTtext id="Txtcellno" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTxtfaxno" runat="server" Text="Fax" /></td><td><tt:TTtext id="Txtfaxno" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTXTPGNO" runat="server" Text="Pager" /></td><td><tt:TTtext id="TXTPGNO" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTxtEmailid" runat="server" Text="E-mail" /></td><td><tt:TTtext id="TxtEmailid" runat="server" /><tt:TTtext id="TxtEmailid1" runat="server" /></td></tr>
            <tr><td><asp:Label id="LTxtweb" runat="server" Text="Web Site" /></td><td><asp:TextBox id="Txtweb" runat="server" /></td></tr>
            <tr><td><asp:Label id="LCHKADdrForCOmmn" runat="server" Text="Address for communication" /></td><td><asp:CheckBox id="ChkAddrForCommn" runat="server" /></td></tr>
        </table>
        <input id="Hdnaddtype" type="hidden" runat="server" />
        <input id="Hdnadddesc" type="hidden" runat="server" />
        <input id="Hdnpp" type="hidden" runat="server" />
        <input id="hdnbradd" type="hidden" runat="server" />
    </form>
    <script type="text/javascript">
        // The address types (Hdnaddtype: comma-separated) become the choices of the list.
        var types = document.getElementById('Hdnaddtype').value.split(',');
        for (var i = 0; i < types.length; i++) {
            if (types[i]) document.getElementById('CmbAddType').add(new Option(types[i], types[i]));
        }
    </script>
</body>
</html>
