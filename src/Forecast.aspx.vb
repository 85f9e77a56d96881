' Sets a past sales period, derives an average spend per customer from it, and turns that into a
' forecast quantity per product and then into material purchase estimates. Page_Load creates the
' tables when missing, loads the single config row and renders the product grid. Saving a period
' runs insertConfigData and averagePerHead, which write the config row and empty the three result
' tables. The two forecast buttons call estimateSaleData, which rebuilds Zenvovex_forecast,
' Zenvovex_EstimatePurchase and Zenvovex_EstimatePurchaseByUnitSetting in that order, because each
' step reads the table before it. Every method shares objCnn, and btnSaveProduct_Click reads back
' the inputs and hidden fields that getForcash writes into the grid.
Imports System.Data
Imports POSMySQL.POSControl
Imports System.Text
Imports CLRUtility.Utilitys

Partial Public Class Inventory_Forecast

    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' objDB runs every query. objCnn is replaced in Page_Load, which ASP.NET runs before any
    ''' postback event handler, so the handlers always find it open.
    ''' </summary>
    Private objDB As New CDBUtil
    Private objCnn As New MySql.Data.MySqlClient.MySqlConnection
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The connection is set up on every request, postbacks included, because every method on
        ' the page passes objCnn.
        objCnn = objDB.EstablishConnection()

        ' Returning false from the confirm cancels the submit, so btnSaveConfig_Click runs only
        ' when the user accepts. The message warns that saving a period clears the forecast data,
        ' as insertConfigData does.
        btnSaveConfig.Attributes("onclick") = "if (! confirm('ถ้าคุณบันทึกช่วงเวลาใหม่ระบบจะล้างข้อมูลการประมาณการใหม่ทั้งหมด คุณต้องการบันทึกช่วงเวลาในการประมาณใช่หรือไม่')) return false;"
        If IsPostBack = False Then

            ' Must run before getConfigData, which reads Zenvovex_ConfigEstimateDate. IF NOT
            ' EXISTS makes repeat calls harmless.
            createTable()

            getConfigData()


            getProductGroup()
            ' On first load the group list selects its inserted "-1" item, so this asks for
            ' departments of group -1, finds none and shows only the "show all" item.
            getProductDept(ddlProductGroup.SelectedValue)

            ' With department -1 and group -1, the grid lists every product outside groups 1 and
            ' 2.
            getForcash(ddlProductDept.SelectedValue)


        End If
    End Sub
    ''' <summary>
    ''' actionBy 1 derives customers from the sale figure and actionBy 2 derives the sale figure
    ''' from customers. Any other value keeps both typed values. The figures are then saved and the
    ''' three result tables rebuilt from the saved period.
    ''' </summary>
    Public Sub estimateSaleData(ByVal actionBy As Integer)
        Dim strsql As String = ""
        Dim dtt As New DataTable
        Dim avgPerHead As Decimal = 0D
        Dim estimateSale As Decimal = 0D
        Dim customer As Decimal = 0D

        ' A non-numeric average per head is treated as 0. Non-numeric sale or customer input, or an
        ' average of 0 when customers are derived from the sale, ends the run with nothing saved.
        If IsNumeric(txtAvgHead.Text) Then avgPerHead = CDec(txtAvgHead.Text)

        If IsNumeric(txtEstimateSale.Text) Then
            estimateSale = CDec(txtEstimateSale.Text)
        Else
            Exit Sub
        End If
        If IsNumeric(txtCutomerNo.Text) Then
            customer = CDec(txtCutomerNo.Text)
        Else
            Exit Sub
        End If
        ' Both figures were read before this, so the one that gets derived still had to be
        ' numeric.
        Select Case actionBy
            Case 1 'คำนวณค่าลูกค้าก่อน
                If avgPerHead = 0 Then Exit Sub
                ' E.g. sale 50000 at 250 per head gives 200 customers.
                customer = estimateSale / avgPerHead
            Case 2 'คำนวณยอดขายก่อน
                ' E.g. 300 customers at 250 per head gives a sale of 75000.
                estimateSale = customer * avgPerHead
        End Select


        ' There is no WHERE, so every config row is updated. The page treats the table as holding
        ' one row.
        strsql = "UPDATE Zenvovex_ConfigEstimateDate SET avgperhead=" & avgPerHead & ",estimatesale=" & estimateSale & ",customer=" & customer
        objDB.sqlExecute(strsql, objCnn)


        ' Row 0 must exist. The forecast buttons are enabled only when getConfigData finds a
        ' config row.
        strsql = "SELECT StartDate,EndDate,AvgPerHead,EstimateSale,Customer FROM Zenvovex_ConfigEstimateDate"
        dtt = objDB.List(strsql, objCnn)
        Dim estimateDate_start As Date = dtt.Rows(0)("StartDate")
        Dim estimateDate_end As Date = dtt.Rows(0)("EndDate")

        ' Deleting first keeps the insert clear of the ProductID key. Each non-deleted product
        ' gets one row whose qty is its total amount sold in the saved period. The LEFT JOIN and
        ' CASE give 0 to products with no sales.
        strsql = "DELETE FROM Zenvovex_forecast; " & _
          "INSERT INTO Zenvovex_forecast(productid,productdeptid,qty) " & _
          "SELECT p.productid,p.ProductDeptID,CASE WHEN dd.qty IS NULL THEN 0 ELSE dd.qty END AS qty " & _
          "FROM products p " & _
          "LEFT JOIN (SELECT od.productid,SUM(od.amount)AS Qty " & _
          " FROM ordertransaction ot" & _
          " INNER JOIN orderdetail od ON ot.transactionid=od.transactionid AND ot.computerid=od.ComputerID" & _
          " WHERE ot.SaleDate BETWEEN " & FormatDate(estimateDate_start) & " AND " & FormatDate(estimateDate_end) & _
          " AND od.productid " & _
          " GROUP BY od.productid)dd ON p.productid=dd.productid" & _
          " WHERE p.deleted = 0" & _
          " ORDER BY qty"

        objDB.sqlExecute(strsql, objCnn)

        ' Ratio is the product's sold quantity as a percentage of CountCustomerByProduct, the
        ' total that averagePerHead stored, e.g. 36 of 360 gives 10.00. The WHERE compares the
        ' column with itself, so every row is updated.
        strsql = "UPDATE Zenvovex_forecast SET Ratio=Round(((Zenvovex_forecast.Qty/(SELECT CountCustomerByProduct FROM Zenvovex_ConfigEstimateDate))*100),2) WHERE Zenvovex_forecast.productid = Zenvovex_forecast.ProductID"
        objDB.sqlExecute(strsql, objCnn)

        ' Applies each ratio to the forecast customer count, e.g. ratio 10 with 200 customers
        ' gives 20.
        strsql = "UPDATE Zenvovex_forecast SET EstimateSale=Round(((Zenvovex_forecast.Ratio *(SELECT customer FROM Zenvovex_ConfigEstimateDate))/100),2) WHERE Zenvovex_forecast.productid = Zenvovex_forecast.ProductID"
        objDB.sqlExecute(strsql, objCnn)



        'เก็บค่าวัตถุดิบตามการวิเคราะห์
        strsql = "DELETE FROM Zenvovex_EstimatePurchase;" & _
        "INSERT INTO Zenvovex_EstimatePurchase(ProductId,MaterialId,EstimatePurchase) " & _
        "SELECT p.productid,m.MaterialID,(ROUND(SUM(f.EstimateSale * pc.materialamount)+0.5,0))AS qty " & _
        "FROM  pcomponentgroup pg " & _
        "JOIN  productcomponent pc ON  pg.PGroupID=pc.PGroupID AND  pg.ProductID=pc.ProductID " & _
        "JOIN materials m ON pc.MaterialID=m.MaterialID  " & _
        "JOIN products p ON pc.ProductID=p.ProductID  " & _
        "JOIN productdept d ON p.ProductDeptID=d.ProductDeptID " & _
        "JOIN productgroup g ON d.ProductGroupID=g.ProductGroupID " & _
        "JOIN Zenvovex_forecast f ON p.productid=f.productid " & _
        "WHERE p.Deleted = 0 And p.ProductSet = 0 And m.Deleted = 0 And d.Deleted = 0 And g.Deleted = 0 And pc.SaleMode = 1 " & _
        "GROUP BY g.ProductLevelID,p.productid,m.MaterialID"


        ' Builds one row per product and material. It sums forecast quantity times the recipe
        ' amount, adds 0.5 and rounds to a whole number, so 12.3 becomes 13. Only recipe lines
        ' with SaleMode 1 on non-set products count, and the product, material, department and
        ' group must not be deleted.
        objDB.sqlExecute(strsql, objCnn)

        'ส่วนนี้คำนวณตามห่อ และแยกตามหน่วยใหญ่

        strsql = "DELETE FROM Zenvovex_EstimatePurchaseByUnitSetting;" & _
              "INSERT INTO Zenvovex_EstimatePurchaseByUnitSetting(MaterialId,UnitSmallID,UnitLargeID,UnitLargeName,UnitSmallRatio,UnitsmallAmount,EstimatePurchase) " & _
              "SELECT m.materialid,um.UnitSmallID,ul.UnitLargeID,ul.UnitLargeName,ur.UnitSmallRatio," & _
              " ROUND(SUM(es.EstimatePurchase) * ur.unitsmallratio,0)AS UnitsmallAmount," & _
              "ROUND(((SUM(es.EstimatePurchase) * ur.unitsmallratio)/ur.UnitSmallRatio),0)AS EstimateByUnit" & _
              " FROM Zenvovex_EstimatePurchase es" & _
              " INNER JOIN  materials m ON es.MaterialId=m.MaterialID" & _
              " INNER JOIN unitsmall um ON m.unitsmallid=um.unitsmallid" & _
              " INNER JOIN unitratio ur ON um.unitsmallid=ur.unitsmallid" & _
              " INNER JOIN unitlarge ul ON ur.unitlargeid=ul.unitlargeid" & _
              " WHERE ur.unitlargeid=ul.unitlargeid AND ur.Deleted=0 AND m.Deleted=0 GROUP BY es.MaterialId,ul.UnitLargeID"
        ' Totals each material across products, once for each large unit linked through unitratio.
        ' UnitsmallAmount is that total times UnitSmallRatio, e.g. 13 with a ratio of 12 gives
        ' 156, and EstimatePurchase gives back 13.
        objDB.sqlExecute(strsql, objCnn)


        ' Reloads the inputs, so the derived figure shows as a whole number, and then redraws the
        ' grid with the new ratios and estimates.
        getConfigData()
        getForcash(ddlProductDept.SelectedValue)

    End Sub

    ''' <summary>
    ''' Fills the period pickers, inputs and the sale/count label from the config row. The forecast
    ''' buttons are enabled only when a config row exists.
    ''' </summary>
    Public Sub getConfigData()
        Dim dt As New DataTable
        Dim strSql As String = "SELECT * FROM Zenvovex_ConfigEstimateDate"
        dt = objDB.List(strSql, objCnn)
        If dt.Rows.Count > 0 Then
            ' Only row 0 is read.
            Dim sDate As Date = dt.Rows(0)("StartDate")
            Dim eDate As Date = dt.Rows(0)("EndDate")

            ' insertConfigData reads the posted fields as this prefix plus _month and _year, so
            ' the prefix must stay in step with it.
            date_bystartmonth.InnerHtml = ShowDropDownListDate("date_stratmonth", "font_large_black", 2, sDate.Day, sDate.Month, sDate.Year, 1, 1, True, False, True, True)
            date_byendmonth.InnerHtml = ShowDropDownListDate("date_endmonth", "font_large_black", 2, eDate.Day, eDate.Month, eDate.Year, 1, 1, True, False, True, True)
            ' "###0" rounds to whole numbers, e.g. 249.6 shows as 250.
            txtAvgHead.Text = Format(dt.Rows(0)("AvgPerHead"), "###0")
            txtEstimateSale.Text = Format(dt.Rows(0)("EstimateSale"), "###0")
            txtCutomerNo.Text = Format(dt.Rows(0)("Customer"), "###0")
            btnForcash.Enabled = True
            btnForecastByCustomer.Enabled = True

            ' Shows the two figures that averagePerHead divides to get the average.
            lbAvgHead.Text = "( " & Format(dt.Rows(0)("TotalSaleByProduct"), "###0") & "/" & _
                                    Format(dt.Rows(0)("CountCustomerByProduct"), "###0") & " )"
        Else
            ' With no saved period the pickers default to the span from two months back to the
            ' current month.
            date_bystartmonth.InnerHtml = ShowDropDownListDate("date_stratmonth", "font_large_black", 2, Now.Day, Now.AddMonths(-2).Month, Now.AddMonths(-2).Year, 1, 1, True, False, True, True)
            date_byendmonth.InnerHtml = ShowDropDownListDate("date_endmonth", "font_large_black", 2, Now.Day, Now.Month, Now.Year, 1, 1, True, False, True, True)
            txtAvgHead.Text = Format(0, "###0")
            txtEstimateSale.Text = Format(0, "###0")
            txtCutomerNo.Text = Format(0, "###0")
            ' Disabled because estimateSaleData needs a config row to read the period from.
            btnForcash.Enabled = False
            btnForecastByCustomer.Enabled = False

            lbAvgHead.Text = "( " & Format(0, "###0") & "/" & _
                                    Format(0, "###0") & " )"
        End If

    End Sub

    ''' <summary>
    ''' Creates five tables when they are missing. Zenvovex_ConfigEstimateDate has no key, and the
    ''' page uses its first row. Any error here is ignored, so the page still loads and later
    ''' queries fail instead.
    ''' </summary>
    Public Sub createTable()
        Try
            Dim StrSql As String = "CREATE TABLE IF NOT EXISTS Zenvovex_ConfigEstimateDate(StartDate DATE NULL,EndDate DATE NULL,EstimateDate DATE NULL,AvgPerHead DECIMAL(18,4) NOT NULL DEFAULT'0',EstimateSale DECIMAL(18,4)NOT NULL DEFAULT'0',Customer DECIMAL(18,4)NOT NULL DEFAULT'0',TotalSaleByProduct DECIMAL(18,4)NOT NULL DEFAULT'0',CountCustomerByProduct DECIMAL(18,4)NOT NULL DEFAULT'0',AllowEditRowData TINYINT(4)NOT NULL DEFAULT'0');"
            objDB.sqlExecute(StrSql, objCnn)

            ' averagePerHead reads this list to choose which products' sold quantity counts as
            ' customers.
            StrSql = "CREATE TABLE IF NOT EXISTS Zenvovex_ProductSetting(ProductDeptID INT(11) NOT NULL DEFAULT'0',ProductId INT(11) NOT NULL DEFAULT'0',PRIMARY KEY (ProductDeptID,ProductId));"
            objDB.sqlExecute(StrSql, objCnn)

            StrSql = "CREATE TABLE IF NOT EXISTS Zenvovex_forecast(ProductID INT(11) NOT NULL DEFAULT'0',ProductDeptID INT(11) NOT NULL DEFAULT'0',Qty DECIMAL(18,4) NOT NULL DEFAULT'0',Ratio DECIMAL(18,4) NOT NULL DEFAULT'0',EstimateSale DECIMAL(18,4)NOT NULL DEFAULT'0',PRIMARY KEY(ProductID));"
            objDB.sqlExecute(StrSql, objCnn)

            StrSql = "CREATE TABLE IF NOT EXISTS Zenvovex_EstimatePurchase(ProductId INT(11) NOT NULL DEFAULT'0',MaterialId INT(11) NOT NULL DEFAULT'0',EstimatePurchase DECIMAL(18,4)NOT NULL DEFAULT'0',PRIMARY KEY(ProductId,MaterialId))"
            objDB.sqlExecute(StrSql, objCnn)

            StrSql = "CREATE TABLE IF NOT EXISTS Zenvovex_EstimatePurchaseByUnitSetting(MaterialId INT(11) NOT NULL DEFAULT'0',UnitSmallID INT(11) NOT NULL DEFAULT'0',UnitLargeID INT(11) NOT NULL DEFAULT'0',UnitLargeName NVARCHAR(50) NULL,UnitSmallRatio INT(11) NOT NULL DEFAULT'0',UnitsmallAmount DECIMAL(18,4) NOT NULL DEFAULT'0',EstimatePurchase DECIMAL(18,4) NOT NULL DEFAULT'0',PRIMARY KEY (MaterialId,UnitLargeID));"
            objDB.sqlExecute(StrSql, objCnn)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Both branches save the same period. The start is day 1 of the start month and the end is the
    ''' last day of the end month, e.g. end month 2 of a leap year gives day 29. A missing field
    ''' ends the call with nothing saved.
    ''' </summary>
    Public Sub insertConfigData()
        Dim dt As New DataTable
        Dim strSql As String = "SELECT * FROM Zenvovex_ConfigEstimateDate"
        dt = objDB.List(strSql, objCnn)
        Dim avgPerHead As Decimal = 0D
        If dt.Rows.Count > 0 Then
            'UPDATE
            Dim sDate As Date
            Dim eDate As Date
            If Request.Form("date_stratmonth_month") <> "" And Request.Form("date_stratmonth_year") <> "" Then
                sDate = New Date(Request.Form("date_stratmonth_year"), Request.Form("date_stratmonth_month"), 1)
            Else
                Exit Sub
            End If
            If Request.Form("date_endmonth_month") <> "" And Request.Form("date_endmonth_year") <> "" Then
                ' The form strings are converted to numbers implicitly. A non-numeric value
                ' throws, and btnSaveConfig_Click catches it.
                eDate = New Date(Request.Form("date_endmonth_year"), Request.Form("date_endmonth_month"), Date.DaysInMonth(Request.Form("date_endmonth_year"), Request.Form("date_endmonth_month")))
            Else
                Exit Sub
            End If

            ' averagePerHead runs before the update, so a throw there leaves the stored period
            ' unchanged.
            avgPerHead = averagePerHead(sDate, eDate)

            txtAvgHead.Text = Format(avgPerHead, "###0")

            ' Resets the sale and customer figures to 0 because they belonged to the old period,
            ' and stamps today as EstimateDate.
            strSql = "UPDATE Zenvovex_ConfigEstimateDate SET startdate=" & FormatDate(sDate) & ", enddate=" & FormatDate(eDate) & ",avgperhead=" & avgPerHead & ",EstimateSale=0,customer=0,EstimateDate=" & FormatDate(Now.Date)
            objDB.sqlExecute(strSql, objCnn)

            ' The old forecast, ratios and purchase estimates below are then cleared because they
            ' came from the previous period.
            date_bystartmonth.InnerHtml = ShowDropDownListDate("date_stratmonth", "font_large_black", 2, sDate.Day, sDate.Month, sDate.Year, 1, 1, True, False, True, True)
            date_byendmonth.InnerHtml = ShowDropDownListDate("date_endmonth", "font_large_black", 2, eDate.Day, eDate.Month, eDate.Year, 1, 1, True, False, True, True)

            'Clear Ratio
            objDB.sqlExecute("DELETE FROM Zenvovex_forecast;", objCnn)
            'Clear EstimatePurchase
            objDB.sqlExecute("DELETE FROM Zenvovex_EstimatePurchase;", objCnn)
            'Clear EstimatePurchaseByUnitSetting
            objDB.sqlExecute("DELETE FROM Zenvovex_EstimatePurchaseByUnitSetting;", objCnn)

        Else
            ''ค้นหาค่าเฉลี่ยจำนวนลูกค้าต่อครั้ง
            Dim sDate As Date
            Dim eDate As Date
            If Request.Form("date_stratmonth_month") <> "" And Request.Form("date_stratmonth_year") <> "" Then
                sDate = New Date(Request.Form("date_stratmonth_year"), Request.Form("date_stratmonth_month"), 1)
            Else
                Exit Sub
            End If
            If Request.Form("date_endmonth_month") <> "" And Request.Form("date_endmonth_year") <> "" Then
                eDate = New Date(Request.Form("date_endmonth_year"), Request.Form("date_endmonth_month"), Date.DaysInMonth(Request.Form("date_endmonth_year"), Request.Form("date_endmonth_month")))
            Else
                Exit Sub
            End If
            avgPerHead = averagePerHead(sDate, eDate)

            txtAvgHead.Text = Format(avgPerHead, "###0")

            ' Columns left out take their defaults of 0, AllowEditRowData included.
            strSql = "INSERT INTO Zenvovex_ConfigEstimateDate(startdate,enddate,avgperhead,EstimateDate)" & _
                     "VALUES(" & FormatDate(sDate) & "," & FormatDate(eDate) & "," & avgPerHead & "," & FormatDate(Now.Date) & ");"
            objDB.sqlExecute(strSql, objCnn)
            ' The config row exists only now, so the two figures averagePerHead stores are written again.
            averagePerHead(sDate, eDate)

            ' Redraws the pickers with the saved dates, and the result tables are then emptied as
            ' in the update branch.
            date_bystartmonth.InnerHtml = ShowDropDownListDate("date_stratmonth", "font_large_black", 2, sDate.Day, sDate.Month, sDate.Year, 1, 1, True, False, True, True)
            date_byendmonth.InnerHtml = ShowDropDownListDate("date_endmonth", "font_large_black", 2, eDate.Day, eDate.Month, eDate.Year, 1, 1, True, False, True, True)

            'Clear Ratio
            objDB.sqlExecute("DELETE FROM Zenvovex_forecast;", objCnn)
            'Clear EstimatePurchase
            objDB.sqlExecute("DELETE FROM Zenvovex_EstimatePurchase;", objCnn)
            'Clear EstimatePurchaseByUnitSetting
            objDB.sqlExecute("DELETE FROM Zenvovex_EstimatePurchaseByUnitSetting;", objCnn)

        End If

    End Sub

    ''' <summary>
    ''' Average spend per customer for the period. The "customer" count is the total quantity sold
    ''' of products listed in Zenvovex_ProductSetting.
    ''' </summary>
    Public Function averagePerHead(ByVal startDate As Date, ByVal endDate As Date) As Decimal
        Dim strSql As String = ""
        Dim dt As New DataTable
        Dim avgPerHead As Decimal = 0D
        Dim customerCount As Decimal = 0D
        Dim totalSale As Decimal = 0D
        ' The customer count is the sold amount of the products listed in Zenvovex_ProductSetting
        ' within the period. It has no filter on transaction status, unlike the sale total below.
        strSql = "SELECT SUM(od.amount)as TotalAmount FROM ordertransaction ot INNER JOIN orderdetail od ON ot.transactionid=od.transactionid AND ot.computerid=od.ComputerID WHERE ot.SaleDate BETWEEN " & FormatDate(startDate) & " AND  " & FormatDate(endDate) & " AND od.productid IN(SELECT productid FROM Zenvovex_ProductSetting)"
        dt = objDB.List(strSql, objCnn)

        If dt.Rows.Count > 0 Then
            ' A SUM over no rows still returns one row, holding NULL, so this check is the usual
            ' path to 0.
            If Not IsDBNull(dt.Rows(0)("TotalAmount")) Then
                customerCount = CDec(dt.Rows(0)("TotalAmount"))
            Else
                customerCount = 0D
            End If
        Else
            customerCount = 0D
        End If

        ' The sale total adds SalePrice from orderdiscountdetail, joined on three keys, for
        ' transactions with status 2 only.
        strSql = "SELECT SUM(dd.SalePrice)AS sumSaleprice FROM ordertransaction ot INNER JOIN orderdetail od ON ot.transactionid=od.transactionid AND ot.computerid=od.ComputerID INNER JOIN orderdiscountdetail dd ON od.OrderDetailID=dd.OrderDetailID AND od.ComputerID=dd.ComputerID AND od.TransactionID=dd.TransactionID WHERE ot.SaleDate BETWEEN " & FormatDate(startDate) & " AND  " & FormatDate(endDate) & " AND ot.TransactionStatusID=2"
        dt = objDB.List(strSql, objCnn)

        If dt.Rows.Count > 0 Then
            If Not IsDBNull(dt.Rows(0)("sumSaleprice")) Then
                totalSale = CDec(dt.Rows(0)("sumSaleprice"))
            Else
                totalSale = 0D
            End If
        Else
            totalSale = 0D
        End If


        ' Rounded to a whole number, e.g. 90000 over 360 gives 250. With no counted sales this
        ' throws before anything is stored, so the saved period keeps its figures.
        avgPerHead = CDec(Format(totalSale / customerCount, "###0"))

        ' This runs only after the division succeeds. With no WHERE it updates every config row.
        strSql = "UPDATE Zenvovex_ConfigEstimateDate SET CountCustomerByProduct=" & customerCount & ",TotalSaleByProduct=" & totalSale & ";"
        objDB.sqlExecute(strSql, objCnn)


        Return avgPerHead

    End Function

    ''' <summary>
    ''' Rebuilds the department list for one group, with a "-1" item first. getForcash ignores the
    ''' department when the group is -1.
    ''' </summary>
    Public Sub getProductDept(ByVal productGroupID As Integer)
        Dim strsql As String = ""
        Dim dtb As New DataTable
        strsql = "SELECT productdeptid,CONCAT(productdeptcode,':',productdeptname)AS deptname FROM productdept WHERE deleted=0 AND productgroupid=" & productGroupID
        dtb = objDB.List(strsql, objCnn)
        ddlProductDept.Items.Clear()
        If dtb.Rows.Count > 0 Then
            ddlProductDept.DataTextField = "deptname"
            ddlProductDept.DataValueField = "productdeptid"
            ddlProductDept.DataSource = dtb
            ddlProductDept.DataBind()

            ddlProductDept.Items.Insert(0, "--แสดงทั้งหมด--")
            ddlProductDept.Items(0).Value = -1
        Else

            ' When the group is a real one with no departments, the "-1" item shows a not-found
            ' text, and the grid then shows the whole group.
            If ddlProductGroup.SelectedValue = -1D Then
                ddlProductDept.Items.Insert(0, "--แสดงทั้งหมด--")
                ddlProductDept.Items(0).Value = -1
            Else
                ddlProductDept.Items.Insert(0, "--ไม่พบหมวดสินค้า--")
                ddlProductDept.Items(0).Value = -1
            End If

        End If
    End Sub

    Public Sub getProductGroup()
        Dim strsql As String = ""
        Dim dtb As New DataTable
        ' Groups 1 and 2 are left out here and in getForcash, so the list and the grid agree.
        strsql = "SELECT productgroupid,CONCAT(productgroupcode,':',productgroupname)AS groupname FROM productgroup WHERE deleted=0 and productgroupid not in(1,2)"
        dtb = objDB.List(strsql, objCnn)
        If dtb.Rows.Count > 0 Then
            ddlProductGroup.DataTextField = "groupname"
            ddlProductGroup.DataValueField = "productgroupid"
            ddlProductGroup.DataSource = dtb
            ddlProductGroup.DataBind()
        End If
        ' The "-1" item is added even when no groups are found, so the list always has a
        ' selection.
        ddlProductGroup.Items.Insert(0, "--แสดงทั้งหมด--")
        ddlProductGroup.Items(0).Value = -1
    End Sub

    ''' <summary>
    ''' Departments are reloaded first because the grid filter reads the new department selection,
    ''' which falls back to the "-1" item.
    ''' </summary>
    Protected Sub ddlProductGroup_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlProductGroup.SelectedIndexChanged
        getProductDept(ddlProductGroup.SelectedValue)
        getForcash(ddlProductDept.SelectedValue)
    End Sub

    ''' <summary>
    ''' Reads back the grid's editable ratio inputs. Their names carry the grid row index, and
    ''' hdfRecord holds how many were rendered. An UPDATE for a product with no forecast row changes
    ''' nothing.
    ''' </summary>
    Protected Sub btnSaveProduct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveProduct.Click
        Dim strSql As String = ""
        Dim ratio As Decimal = 0D, prodID As Integer = 0, deptID As Integer = 0, rowRecord As Integer = 0, i As Integer
        Dim strbuff As New StringBuilder

        Try
            rowRecord = Request.Form("hdfRecord")

            If rowRecord > 0 Then 'มากกว่า 0
                For i = 0 To rowRecord
                    ratio = Request.Form("prodQty_" & i)
                    prodID = Request.Form("hdf_p_" & i)
                    deptID = Request.Form("hdf_d_" & i)

                    strbuff.Append("UPDATE zenvovex_forecast SET ratio=" & ratio & " WHERE productid=" & prodID & " AND productdeptid=" & deptID & ";")
                Next

                ' All updates go to the server as one batch in a single call.
                objDB.sqlExecute(strbuff.ToString, objCnn)

                ' Recomputes each estimate from the edited ratios without rounding, e.g. ratio 5
                ' with 200 customers gives 10. The material tables keep their values until a
                ' forecast button is pressed again.
                strSql = "UPDATE Zenvovex_forecast SET EstimateSale=((Zenvovex_forecast.Ratio *(SELECT customer FROM Zenvovex_ConfigEstimateDate))/100) WHERE Zenvovex_forecast.productid = Zenvovex_forecast.ProductID"
                objDB.sqlExecute(strSql, objCnn)

            End If

            getForcash(ddlProductDept.SelectedValue)
        Catch ex As Exception
            ' E.g. a ratio that is not a number: nothing is saved, and the user is told.
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", "alert('บันทึกอัตราส่วนไม่สำเร็จ');", True)
        End Try
    End Sub

    Protected Sub ddlProductDept_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlProductDept.SelectedIndexChanged
        getForcash(ddlProductDept.SelectedValue)
    End Sub

    ''' <summary>
    ''' Builds the product grid as HTML in resultdata. It shows ratio and estimated sale per product
    ''' and gives an editable ratio field to products that sold nothing in the period.
    ''' </summary>
    Public Sub getForcash(ByVal productDeptId As Integer)
        Dim strSql As String = ""
        Dim dt As New DataTable
        Dim strbuff_body As New StringBuilder
        Dim str_color As String 'สี
        Dim iAllowEditRowData As Integer = 0
        Dim i As Integer = 0
        Dim record As Integer = 0


        strSql = "SELECT * FROM Zenvovex_ConfigEstimateDate"
        dt = objDB.List(strSql, objCnn)
        If dt.Rows.Count > 0 Then
            iAllowEditRowData = CInt(dt.Rows(0)("AllowEditRowData"))
        End If

        ' Lists every non-deleted product in a non-deleted department and group. Products with no
        ' forecast row show 0 through the CASE expressions.
        strSql = "SELECT pp.productgroupid,pp.productdeptid,pp.productid,pp.productcode,pp.productname " & _
                 ",CASE WHEN f.qty IS NULL THEN 0 ELSE f.qty END AS qty,CASE WHEN f.ratio IS NULL THEN 0 ELSE f.ratio END AS ratio" & _
                 ",CASE WHEN f.estimatesale IS NULL THEN 0 ELSE f.estimatesale END AS estimatesale" & _
                 " FROM (SELECT pg.productgroupid,pd.productdeptid,p.productid,p.productcode,p.ProductName" & _
                 " FROM productgroup pg" & _
                 " INNER JOIN productdept pd ON pg.productgroupid=pd.productgroupid" & _
                 " INNER JOIN products p ON pd.productdeptid=p.productdeptid" & _
                 " WHERE p.deleted=0 AND pd.deleted=0 AND pg.deleted=0)pp" & _
                 " LEFT JOIN  Zenvovex_forecast  f ON pp.productid=f.productid "

        strSql = strSql & " WHERE 0=0 " & _
                " and pp.productgroupid not in(1,2)"

        ' The group filter applies only to a real group, and the department filter applies only
        ' inside one.
        If ddlProductGroup.SelectedValue <> -1D Then
            strSql = strSql & " and pp.productgroupid=" & ddlProductGroup.SelectedValue
            If productDeptId <> -1 Then
                strSql = strSql & " and pp.productdeptid=" & productDeptId
            End If
        End If

        ' In MySQL, ascending order puts NULL qty first, so products without forecast rows come
        ' first.
        strSql = strSql & " ORDER BY f.qty,pp.productcode"

        dt = objDB.List(strSql, objCnn)
        strbuff_body.Append(" <table class=""adminlist"" cellspacing=""1"">")
        strbuff_body.Append("<thead>")
        strbuff_body.Append("<tr>")
        strbuff_body.Append("<th nowrap=""nowrap"" style=""width: 2%; height: 25px;"">")
        strbuff_body.Append("#")
        strbuff_body.Append("</th>")
        strbuff_body.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & "รหัสสินค้า")
        strbuff_body.Append("</th>")
        strbuff_body.Append("<th nowrap=""nowrap"">" & "ชื่อสินค้า")
        strbuff_body.Append("</th>")
        strbuff_body.Append("</th>")
        strbuff_body.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & "อัตราส่วน<br>ลูกค้า")
        strbuff_body.Append("</th>")
        strbuff_body.Append("<th nowrap=""nowrap"" style=""width:10%;"">" & "ยอดขาย<br>ประมาณการ")
        strbuff_body.Append("</th>")
        strbuff_body.Append("</thead>")
        strbuff_body.Append("<tbody>")

        If dt.Rows.Count > 0 Then
            For i = 0 To dt.Rows.Count - 1
                strbuff_body.Append("<tr>")
                strbuff_body.Append("<td style=""text-align:center"">" & (i + 1) & ".</td>")
                strbuff_body.Append("<td>" & dt.Rows(i)("productcode") & "</td>")
                strbuff_body.Append("<td>" & dt.Rows(i)("productname") & "</td>")

                str_color = ""
                If dt.Rows(i)("qty") = 0 Then
                    str_color = ""
                Else
                    str_color = ""
                End If

                ' A product sold in the period shows its ratio read-only. A product that sold
                ' nothing gets a text box plus hidden product and department ids, so its ratio can
                ' be entered by hand.
                If dt.Rows(i)("qty") > 0 Then
                    strbuff_body.Append("<td  align=""center"">" & Decimal.Round(CDec(dt.Rows(i)("ratio"))) & "</td>")
                    strbuff_body.Append("<td  align=""center"">" & Decimal.Round(CDec(dt.Rows(i)("estimatesale"))) & "</td>")
                Else
                    strbuff_body.Append("<td>" & _
                                         "<input class=""txtMV"" type=""text"" id=""prodQty_" & i & """ name=""prodQty_" & i & """ value=""" & Format(dt.Rows(i)("ratio"), "###0.00") & """ " & str_color & "/>" & _
                                         "<input name=""hdf_p_" & i & """ type=""hidden"" id=""hdf_p_" & i & """ value=""" & dt.Rows(i)("productid") & """>" & _
                                         "<input name=""hdf_d_" & i & """ type=""hidden"" id=""hdf_d_" & i & """ value=""" & dt.Rows(i)("productdeptid") & """>" & _
                                         "</td>")


                    strbuff_body.Append("<td  align=""center"">" & Decimal.Round(CDec(dt.Rows(i)("estimatesale"))) & "</td>")
                    ' Counts only the editable rows. The total is written into hdfRecord below.
                    record = record + 1
                End If


                strbuff_body.Append("</tr>")
            Next
        Else
            strbuff_body.Append("<tr>")
            strbuff_body.Append("<td colspan=""6""></td>")
            strbuff_body.Append("</tr>")
        End If

        strbuff_body.Append("<tbody>")

        strbuff_body.Append("<tfoot>")
        strbuff_body.Append("<tr style=""height:25px;"">")
        strbuff_body.Append("<td colspan=""11"">")
        ' hdfRecord sits in the grid's footer, so it posts back with the ratio inputs.
        strbuff_body.Append("<div class=""pagination""><input name=""hdfRecord"" type=""hidden"" id=""hdfRecord"" value=""" & record & """><h3>")
        strbuff_body.Append("</h3></div>")
        strbuff_body.Append("</td>")
        strbuff_body.Append("</tr>")
        strbuff_body.Append("</tfoot>")
        strbuff_body.Append("</table>")
        resultdata.InnerHtml = strbuff_body.ToString
    End Sub

    ''' <summary>
    ''' Opens ProductSetting.aspx in a new window through a startup script that runs when the page
    ''' reloads.
    ''' </summary>
    Protected Sub btnProductSetting_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnProductSetting.Click
        Dim script As String = ""
        script = "var newWindow = window.open('ProductSetting.aspx', '', 'width=800,height=600,toolbar=0,location=0,directories=0,status=0,menuBar=0,scrollBars=1,resizable=1' ); newWindow.focus()"
        Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", script, True)
    End Sub

    ''' <summary>
    ''' The saved period is reloaded to refresh the label and enable the buttons. The grid is
    ''' redrawn after the result tables are cleared.
    ''' </summary>
    Protected Sub btnSaveConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveConfig.Click
        Try
            insertConfigData()
            getConfigData()
            getForcash(ddlProductDept.SelectedValue)
        Catch ex As Exception
            ' E.g. months with no counted sales: the period is not saved, and the user is told.
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "KEY", "alert('บันทึกช่วงเวลาไม่สำเร็จ');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Derives customers from the sale figure.
    ''' </summary>
    Protected Sub btnForcash_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnForcash.Click
        estimateSaleData(1)
    End Sub

    ''' <summary>
    ''' Derives the sale figure from the customer count.
    ''' </summary>
    Protected Sub btnForecastByCustomer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnForecastByCustomer.Click
        estimateSaleData(2)
    End Sub
End Class
