''' <summary>
''' Checks the product setting popup. Forecast's button opens ProductSetting.aspx in a new window,
''' and saving there replaces Zenvovex_ProductSetting with exactly the ticked products, each paired
''' with its department.
''' </summary>
Public Class ProductSettingTests

    <Fact>
    Public Sub ProductSettingButtonOpensThePopup()
        Dim html As String = PostBack("Forecast.aspx", Seed(), "btnProductSetting", "ตั้งค่าสินค้า")
        Assert.Contains("window.open('ProductSetting.aspx'", html)
    End Sub

    <Fact>
    Public Sub SavingWritesExactlyTheTickedProducts()
        Seed()
        Dim html As String = Open("ProductSetting.aspx")
        Assert.Matches("checked=""checked"" value=""100""", html)
        Assert.DoesNotContain("A03", html)

        ' Untick product 100 and tick 101 and 102.
        html = PostBack("ProductSetting.aspx", html, "cblProduct$0", Nothing, "cblProduct$1", "101", "cblProduct$3", "102", "btnSave", "บันทึก")

        ' The department ids, 11 and 20, are copied from products at save time.
        Assert.Equal({"11:101", "20:102"}, Rows("SELECT CONCAT(ProductDeptID,':',ProductId) FROM Zenvovex_ProductSetting ORDER BY ProductId"))
        Assert.Matches("checked=""checked"" value=""101""", html)
        Assert.DoesNotMatch("checked=""checked"" value=""100""", html)
    End Sub

End Class
