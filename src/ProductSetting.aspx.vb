Partial Public Class Inventory_ProductSetting

    Inherits System.Web.UI.Page

    ''' <summary>
    ''' One connection is opened on each request and shared by getProduct and btnSave_Click;
    ''' EstablishConnection closes it when the page unloads.
    ''' </summary>
    Private objDB As New CDBUtil
    Private objCnn As New MySql.Data.MySqlClient.MySqlConnection
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Load runs before the button's click event, so the connection is open when saving starts.
        objCnn = objDB.EstablishConnection()
        ' Binding only on the first load keeps the posted ticks for btnSave_Click. Rebinding on a
        ' postback would reset them from the table first.
        If IsPostBack = False Then
            getProduct()
        End If
    End Sub

    ''' <summary>
    ''' Lists the non-deleted products, ticked where they stand in Zenvovex_ProductSetting, the
    ''' products whose sold quantity averagePerHead counts as customers.
    ''' </summary>
    Public Sub getProduct()
        ' MySQL evaluates the IN test to 1 or 0, which gives each product its ticked flag.
        Dim strSql As String = "SELECT productid,CONCAT(productcode,':',productname)AS productname,productid IN(SELECT productid FROM Zenvovex_ProductSetting)AS ticked FROM products WHERE deleted=0 ORDER BY productcode"
        Dim dt As DataTable = objDB.List(strSql, objCnn)
        cblProduct.DataTextField = "productname"
        cblProduct.DataValueField = "productid"
        cblProduct.DataSource = dt
        cblProduct.DataBind()
        ' DataBind makes one item per row in the same order, so index i pairs each row with its
        ' item.
        For i As Integer = 0 To dt.Rows.Count - 1
            cblProduct.Items(i).Selected = CInt(dt.Rows(i)("ticked")) = 1
        Next
    End Sub

    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Saving replaces the whole setting: clear it, then insert one row per ticked item, so
        ' unticked products drop out.
        objDB.sqlExecute("DELETE FROM Zenvovex_ProductSetting;", objCnn)
        For Each item As ListItem In cblProduct.Items
            If item.Selected Then
                ' The department is copied from products, and nothing is inserted if the id
                ' matches no product.
                Using cmd As New MySql.Data.MySqlClient.MySqlCommand("INSERT INTO Zenvovex_ProductSetting(ProductDeptID,ProductId) SELECT productdeptid,productid FROM products WHERE productid=@productid", objCnn)
                    cmd.Parameters.AddWithValue("@productid", item.Value)
                    cmd.ExecuteNonQuery()
                End Using
            End If
        Next
        getProduct()
    End Sub
End Class
