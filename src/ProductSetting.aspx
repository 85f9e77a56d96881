<%@ Page AutoEventWireup="false" CodeBehind="ProductSetting.aspx.vb" Inherits="Inventory_ProductSetting" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>ตั้งค่าสินค้าที่ใช้นับจำนวนลูกค้า</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2>ตั้งค่าสินค้าที่ใช้นับจำนวนลูกค้า</h2>
        <asp:CheckBoxList ID="cblProduct" runat="server" />
        <asp:Button ID="btnSave" runat="server" Text="บันทึก" />
    </form>
</body>
</html>
