''' <summary>
''' Drives Forecast.aspx over HTTP through the Site helpers and checks both the tables it writes and
''' the HTML it returns. Almost every test starts from Seed, which lets the page create its tables
''' and then loads seed.sql, so the expected figures follow from those rows. Forecasting reads the
''' average per head stored with a saved period, so the forecast tests call SavePeriod before
''' posting a forecast button. Each PostBack is given the HTML of the previous response, so the
''' page's hidden and selected fields carry forward.
''' </summary>
Public Class ForecastTests

    ''' <summary>
    ''' These are the tables the page is expected to create, so the first test drops them all before
    ''' its first page load.
    ''' </summary>
    Private Shared ReadOnly ForecastTables() As String = {"Zenvovex_ConfigEstimateDate", "Zenvovex_ProductSetting", "Zenvovex_forecast", "Zenvovex_EstimatePurchase", "Zenvovex_EstimatePurchaseByUnitSetting"}

    <Fact>
    Public Sub FirstLoadCreatesTablesAndListsGroupsAndProducts()
        For Each table As String In ForecastTables
            Query("DROP TABLE IF EXISTS " & table)
        Next
        Seed()
        Dim html As String = Open("Forecast.aspx")

        For Each table As String In ForecastTables
            Assert.Equal(1L, Scalar("SELECT COUNT(*) FROM information_schema.tables WHERE table_schema=DATABASE() AND table_name=@p0", table))
        Next
        Dim groups As String = Regex.Match(html, "<select name=""ddlProductGroup"".*?</select>", RegexOptions.Singleline).Value
        ' The leading "-1" is the show-all entry, and the group ids follow it.
        Assert.Equal({"-1", "3", "4", "6"}, OptionValues(groups))
        Assert.Contains(">--แสดงทั้งหมด--<", groups)
        Assert.Contains("D:เครื่องดื่ม", groups)
        Assert.Equal({"A01", "A02", "A04", "B01"}, Codes(html))
        ' With no saved period, the total sale over customer count reads 0/0.
        Assert.Contains("( 0/0 )", html)
        ' With no saved period there is nothing to forecast from.
        Assert.Equal("disabled", Attr(Regex.Match(html, "<input[^>]*btnForecastByCustomer[^>]*>").Value, "disabled"))
    End Sub
    ''' <summary>Saves the period October-November 2026 as the user does, on the page in html.</summary>
    Private Shared Function SavePeriod(ByVal html As String) As String
        ' The field names follow ShowDropDownListDate's name_month and name_year pattern, using
        ' the page's own date_stratmonth and date_endmonth names.
        Return PostBack("Forecast.aspx", html, "date_stratmonth_month", "10", "date_stratmonth_year", "2026",
                        "date_endmonth_month", "11", "date_endmonth_year", "2026", "btnSaveConfig", "บันทึกช่วงเวลา")
    End Function

    <Fact>
    Public Sub SavingThePeriodStoresTheAveragePerHeadAndClearsTheForecast()
        Dim html As String = Seed()
        ' These forecast and purchase rows exist only to show that saving a period clears them.
        Query("INSERT INTO Zenvovex_forecast(ProductID,Qty) VALUES(100,5); INSERT INTO Zenvovex_EstimatePurchase VALUES(100,500,3); INSERT INTO Zenvovex_EstimatePurchaseByUnitSetting(MaterialId,UnitLargeID) VALUES(500,1)")

        html = SavePeriod(html)

        Dim config As DataRow = Query("SELECT * FROM Zenvovex_ConfigEstimateDate").Rows.Cast(Of DataRow).Single
        Assert.Equal(New Date(2026, 10, 1), config("StartDate"))
        ' The end date is the last day of the end month, so November gives the 30th.
        Assert.Equal(New Date(2026, 11, 30), config("EndDate"))
        ' 200 is TotalSaleByProduct 20000 divided by CountCustomerByProduct 100.
        Assert.Equal(200D, CDec(config("AvgPerHead")))
        Assert.Equal(20000D, CDec(config("TotalSaleByProduct")))
        Assert.Equal(100D, CDec(config("CountCustomerByProduct")))
        ' A sum of zero shows that all three tables were emptied.
        Assert.Equal(0L, Scalar("SELECT (SELECT COUNT(*) FROM Zenvovex_forecast)+(SELECT COUNT(*) FROM Zenvovex_EstimatePurchase)+(SELECT COUNT(*) FROM Zenvovex_EstimatePurchaseByUnitSetting)"))
        Assert.Contains("( 20000/100 )", html)
    End Sub

    <Fact>
    Public Sub APeriodWithoutMonthOrCountedSalesSavesNothing()
        Dim html As String = Seed()
        ' A blank month saves no period.
        PostBack("Forecast.aspx", html, "date_stratmonth_month", "", "btnSaveConfig", "บันทึกช่วงเวลา")
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM Zenvovex_ConfigEstimateDate"))

        ' With no products ticked there is no counted sale, so the period is not saved.
        Query("DELETE FROM Zenvovex_ProductSetting")
        SavePeriod(html)
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM Zenvovex_ConfigEstimateDate"))

        ' A period saved before keeps its average and both figures.
        Query("INSERT INTO Zenvovex_ConfigEstimateDate(StartDate,EndDate,AvgPerHead,TotalSaleByProduct,CountCustomerByProduct) VALUES('2026-09-01','2026-09-30',250,500,2)")
        ' The earlier row must come through untouched, with its four columns printed to four
        ' decimals.
        SavePeriod(html)
        Assert.Equal({"2026-09-01:250.0000:500.0000:2.0000"}, Rows("SELECT CONCAT_WS(':',StartDate,AvgPerHead,TotalSaleByProduct,CountCustomerByProduct) FROM Zenvovex_ConfigEstimateDate"))
    End Sub

    <Fact>
    Public Sub ForecastFromATargetSaleRebuildsTheForecastAndPurchases()
        ' A sale of 40000 at an average of 200 gives the Customer value of 200 checked below.
        Dim html As String = PostBack("Forecast.aspx", SavePeriod(Seed()), "txtEstimateSale", "40000", "btnForcash", "คำนวณจากยอดขาย")

        Assert.Equal(200D, CDec(Scalar("SELECT Customer FROM Zenvovex_ConfigEstimateDate")))
        ' Each row is ProductID:Qty:Ratio:EstimateSale, where EstimateSale is Ratio times 200
        ' customers over 100. For example, product 101 gives 30 x 200 / 100 = 60.
        Assert.Equal({"100:100.0000:100.0000:200.0000", "101:30.0000:30.0000:60.0000", "102:10.0000:10.0000:20.0000", "104:0.0000:0.0000:0.0000", "105:0.0000:0.0000:0.0000"},
                     Rows("SELECT CONCAT_WS(':',ProductID,Qty,Ratio,EstimateSale) FROM Zenvovex_forecast ORDER BY ProductID"))
        ' Product 101 needs 60 x 0.25 = 15 and 102 needs 20 x 0.1 = 2, each bumped up by 0.5 before rounding.
        Assert.Equal({"100:501:301.0000", "101:500:16.0000", "102:500:3.0000"},
                     Rows("SELECT CONCAT_WS(':',ProductId,MaterialId,EstimatePurchase) FROM Zenvovex_EstimatePurchase ORDER BY ProductId"))
        ' Material 500's EstimatePurchase of 19 is the 16 from product 101 plus the 3 from product
        ' 102, repeated on each of its large-unit rows.
        Assert.Equal({"500:1:แพ็ค:228.0000:19.0000", "500:2:ลัง:456.0000:19.0000"},
                     Rows("SELECT CONCAT_WS(':',MaterialId,UnitLargeID,UnitLargeName,UnitsmallAmount,EstimatePurchase) FROM Zenvovex_EstimatePurchaseByUnitSetting ORDER BY UnitLargeID"))
        ' The grid row for A02 shows its ratio of 30 and its estimate of 60.
        Assert.Contains("<td>A02</td><td>ผัดไทย</td><td  align=""center"">30</td><td  align=""center"">60</td>", html)
        ' The derived customer count is written back into the customer box.
        Assert.Contains("value=""200"" name=""txtCutomerNo""", html)
    End Sub

    <Fact>
    Public Sub ANonNumericSaleOrAZeroAverageSavesNoForecast()
        Dim html As String = SavePeriod(Seed())
        ' Both posts reuse the same HTML: one has a non-numeric sale, the other a zero average per
        ' head.
        PostBack("Forecast.aspx", html, "txtEstimateSale", "abc", "btnForcash", "คำนวณจากยอดขาย")
        PostBack("Forecast.aspx", html, "txtAvgHead", "0", "txtEstimateSale", "40000", "btnForcash", "คำนวณจากยอดขาย")
        Assert.Equal(0L, Scalar("SELECT COUNT(*) FROM Zenvovex_forecast"))
        ' EstimateSale staying at 0 shows that neither post stored a sale.
        Assert.Equal(0D, CDec(Scalar("SELECT EstimateSale FROM Zenvovex_ConfigEstimateDate")))
    End Sub

    <Fact>
    Public Sub ForecastFromATargetCustomerCountDerivesTheSale()
        ' 300 customers at the saved average of 200 gives the sale of 60000.
        PostBack("Forecast.aspx", SavePeriod(Seed()), "txtCutomerNo", "300", "btnForecastByCustomer", "คำนวณจากจำนวนลูกค้า")

        Assert.Equal(60000D, CDec(Scalar("SELECT EstimateSale FROM Zenvovex_ConfigEstimateDate")))
        ' Ratio 30 x 300 / 100 = 90.
        Assert.Equal(90D, CDec(Scalar("SELECT EstimateSale FROM Zenvovex_forecast WHERE ProductID=101")))
        ' 90 x 0.25 = 22.5, bumped up by 0.5 to 23 before rounding.
        Assert.Equal(23D, CDec(Scalar("SELECT EstimatePurchase FROM Zenvovex_EstimatePurchase WHERE ProductId=101")))
    End Sub

    <Fact>
    Public Sub GroupAndDepartmentListsFilterTheGrid()
        ' Setting __EVENTTARGET to the list makes the page raise its change event, as an
        ' auto-postback would.
        Dim html As String = PostBack("Forecast.aspx", Seed(), "__EVENTTARGET", "ddlProductGroup", "ddlProductGroup", "3")
        ' Group 3 offers departments 10 and 11 after the show-all entry.
        Assert.Equal({"-1", "10", "11"}, OptionValues(Regex.Match(html, "<select name=""ddlProductDept"".*?</select>", RegexOptions.Singleline).Value))
        Assert.Equal({"A01", "A02", "A04"}, Codes(html))

        Assert.Equal({"A02"}, Codes(PostBack("Forecast.aspx", html, "__EVENTTARGET", "ddlProductDept", "ddlProductDept", "11")))

        html = PostBack("Forecast.aspx", html, "__EVENTTARGET", "ddlProductGroup", "ddlProductGroup", "6")
        ' Group 6 has no departments, so the list shows only its placeholder and the grid is
        ' empty.
        Assert.Contains(">--ไม่พบหมวดสินค้า--<", html)
        Assert.Empty(Codes(html))
    End Sub

    <Fact>
    Public Sub SavedRatiosOfUnsoldProductsRecomputeTheirEstimates()
        Dim html As String = PostBack("Forecast.aspx", SavePeriod(Seed()), "txtEstimateSale", "40000", "btnForcash", "คำนวณจากยอดขาย")
        ' This finds the grid row index whose hidden field holds product 105, so that prodQty_
        ' plus that index edits product 105.
        Dim row As String = Regex.Match(html, "name=""hdf_p_(\d+)"" type=""hidden"" id=""hdf_p_\d+"" value=""105""").Groups(1).Value

        html = PostBack("Forecast.aspx", html, "prodQty_" & row, "12.5", "btnSaveProduct", "บันทึกอัตราส่วน")

        Assert.Equal(12.5D, CDec(Scalar("SELECT Ratio FROM Zenvovex_forecast WHERE ProductID=105")))
        ' 12.5 x 200 / 100 = 25.
        Assert.Equal(25D, CDec(Scalar("SELECT EstimateSale FROM Zenvovex_forecast WHERE ProductID=105")))
        ' The saved ratio is shown back with two decimals.
        Assert.Contains("value=""12.50""", html)
    End Sub

    Private Shared Function OptionValues(ByVal list As String) As IEnumerable(Of String)
        ' Returns the value of every option in the snippet, in document order.
        Return Regex.Matches(list, "value=""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList
    End Function

    ''' <summary>The product codes in the grid, in code order.</summary>
    Private Shared Function Codes(ByVal html As String) As IEnumerable(Of String)
        ' Only cells holding A or B followed by two digits, or S01, count as codes; sorting them
        ' makes the check independent of grid order.
        Return Regex.Matches(html, "<td>([AB]\d\d|S01)</td>").Cast(Of Match).Select(Function(m) m.Groups(1).Value).OrderBy(Function(c) c).ToList
    End Function

End Class
