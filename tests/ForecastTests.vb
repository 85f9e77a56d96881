Public Class ForecastTests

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
        Assert.Equal({"-1", "3", "4", "6"}, Regex.Matches(groups, "value=""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value))
        Assert.Contains(">--แสดงทั้งหมด--<", groups)
        Assert.Contains("D:เครื่องดื่ม", groups)
        Assert.Equal({"A01", "A02", "A04", "B01"}, Codes(html))
        Assert.Contains("( 0/0 )", html)
    End Sub

    ''' <summary>The product codes in the grid, in code order.</summary>
    Private Shared Function Codes(ByVal html As String) As IEnumerable(Of String)
        Return Regex.Matches(html, "<td>([AB]\d\d|S01)</td>").Cast(Of Match).Select(Function(m) m.Groups(1).Value).OrderBy(Function(c) c).ToList
    End Function

End Class
