<%@ Page AutoEventWireup="false" CodeBehind="Forecast.aspx.vb" Inherits="Inventory_Forecast" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>ประมาณการยอดขาย</title>
</head>
<body>
    <form id="form1" runat="server">
        <h2>ประมาณการยอดขาย</h2>
        <p>
            ช่วงเวลาตั้งแต่ <span id="date_bystartmonth" runat="server"></span>
            ถึง <span id="date_byendmonth" runat="server"></span>
            <asp:Button ID="btnProductSetting" runat="server" Text="ตั้งค่าสินค้า" />
            <asp:Button ID="btnSaveConfig" runat="server" Text="บันทึกช่วงเวลา" />
        </p>
        <p>
            ค่าเฉลี่ยต่อหัว <asp:TextBox ID="txtAvgHead" runat="server" />
            <asp:Label ID="lbAvgHead" runat="server" />
        </p>
        <p>
            ยอดขายประมาณการ <asp:TextBox ID="txtEstimateSale" runat="server" />
            <asp:Button ID="btnForcash" runat="server" Text="คำนวณจากยอดขาย" />
        </p>
        <p>
            จำนวนลูกค้า <asp:TextBox ID="txtCutomerNo" runat="server" />
            <asp:Button ID="btnForecastByCustomer" runat="server" Text="คำนวณจากจำนวนลูกค้า" />
        </p>
        <p>
            <asp:Label ID="lb4" runat="server" Text="กลุ่มสินค้า" />
            <asp:DropDownList ID="ddlProductGroup" runat="server" AutoPostBack="true" />
            <asp:Label ID="lb5" runat="server" Text="หมวดสินค้า" />
            <asp:DropDownList ID="ddlProductDept" runat="server" AutoPostBack="true" />
            <asp:Button ID="btnSaveProduct" runat="server" Text="บันทึกอัตราส่วน" />
        </p>
        <div id="resultdata" runat="server"></div>
    </form>
</body>
</html>
