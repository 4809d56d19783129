<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="INVOICE.aspx.vb" Inherits="JalviRia.INVOICE" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Invoice</title>
</head>
<body>
    <form runat="server">
        <asp:ScriptManager runat="server" />
        <div>
            <asp:Label ID="Label1" runat="server" Text="Date" />
            <asp:TextBox ID="txt_date1" runat="server" />
            <asp:Label ID="Label4" runat="server" Text="Customer Code" />
            <asp:TextBox ID="txt_cust_code" runat="server" />
            <asp:Button ID="btn_customer_search" runat="server" Text="Search" />
            <asp:Label ID="Label22" runat="server" Text="Customer" />
            <asp:DropDownList ID="dd_customer" runat="server" />
            <asp:Button ID="btn_customer_name" runat="server" Text="Name" />
        </div>
        <div>
            <asp:Label ID="Label2" runat="server" Text="Delivery Date" />
            <asp:TextBox ID="txt_date2" runat="server" />
            <asp:Label ID="Label5" runat="server" Text="Name" />
            <asp:TextBox ID="txt_name" runat="server" />
            <asp:TextBox ID="txt_address" runat="server" />
            <asp:Label ID="Label3" runat="server" Text="Order No" />
            <asp:TextBox ID="txt_order" runat="server" />
        </div>
        <div>
            <asp:Label ID="Label7" runat="server" Text="Market" />
            <asp:TextBox ID="txt_market" runat="server" />
            <asp:TextBox ID="txt_market_name" runat="server" />
            <asp:Label ID="Label13" runat="server" Text="Area" />
            <asp:TextBox ID="txt_area" runat="server" />
            <asp:Label ID="Label6" runat="server" Text="Time" />
            <asp:DropDownList ID="dd_time" runat="server" />
        </div>
        <div>
            <asp:Label ID="Label8" runat="server" Text="MPO" />
            <asp:TextBox ID="txt_mpo_code" runat="server" />
            <asp:TextBox ID="txt_mpo" runat="server" />
            <asp:Label ID="Label14" runat="server" Text="Route" />
            <asp:TextBox ID="txt_route" runat="server" />
            <asp:Label ID="Label9" runat="server" Text="Invoice No" />
            <asp:TextBox ID="txt_inv_no" runat="server" />
        </div>
        <div>
            <asp:Label ID="Label10" runat="server" Text="Business Type" />
            <asp:TextBox ID="txt_busi_type" runat="server" />
            <asp:Label ID="Label15" runat="server" Text="Invoice Type" />
            <asp:TextBox ID="txt_inv_type" runat="server" />
            <asp:Label ID="Label11" runat="server" Text="Credit Dues" />
            <asp:TextBox ID="txt_credit_dues" runat="server" />
        </div>
        <div>
            <asp:Label ID="Label12" runat="server" Text="Credit Limit" />
            <asp:TextBox ID="txt_credit_limit" runat="server" />
            <asp:Label ID="Label17" runat="server" Text="Credit Days" />
            <asp:TextBox ID="txt_credit_days" runat="server" />
            <asp:Label ID="Label16" runat="server" Text="Available Limit" />
            <asp:TextBox ID="txt_avai_limit" runat="server" />
            <asp:Button ID="Button1" runat="server" Text="Add" />
            <asp:Label ID="Label23" runat="server" Text="Credit" />
            <asp:CheckBox ID="CheckBox1" runat="server" />
            <asp:Label ID="Label26" runat="server" Text="Last Due Days" />
            <asp:TextBox ID="txt_last_due" runat="server" />
        </div>
        <div>
            <asp:Button ID="Button2" runat="server" Text="Button2" />
            <asp:Button ID="Button6" runat="server" Text="Free Qty" />
            <asp:TextBox ID="Text3" runat="server" />
            <asp:Button ID="Button3" runat="server" Text="Button3" />
            <asp:Button ID="Button7" runat="server" Text="Button7" />
            <asp:Button ID="Button4" runat="server" Text="Button4" />
            <asp:Button ID="Button8" runat="server" Text="Button8" />
            <asp:Button ID="Button5" runat="server" Text="Button5" />
            <asp:Button ID="Button9" runat="server" Text="Button9" />
        </div>
        <div>
            <asp:Label ID="Label18" runat="server" Text="Product" />
            <asp:Label ID="Label19" runat="server" Text="Pack Size" />
            <asp:Label ID="Label20" runat="server" Text="Stock" />
            <asp:Label ID="Label21" runat="server" Text="Qty" />
        </div>
        <div>
            <asp:DropDownList ID="dd_product" runat="server" AutoPostBack="True" />
            <asp:TextBox ID="txt_pack_size" runat="server" />
            <asp:TextBox ID="txt_stock" runat="server" />
            <asp:TextBox ID="txt_qty" runat="server" />
            <asp:Button ID="btn_search" runat="server" Text="Search" />
        </div>
        <asp:GridView ID="GridView1" runat="server" />
    </form>
</body>
</html>
