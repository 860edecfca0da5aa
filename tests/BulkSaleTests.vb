Imports Npgsql
Imports Xunit

' The Bulk Sale page's jobs, through the running site (site.sh test loads the seed afresh first).
Public Class BulkSaleTests
    ''' <summary>
    ''' Dates on the page are typed and shown day/month/year, so assertions and form values use this
    ''' text.
    ''' </summary>
    Private Shared ReadOnly TodayText As String = Today.ToString("dd/MM/yyyy")

    ' --- Open, View Previous, Search ---

    <Fact>
    Public Sub ViewPrevious_ListsTheSalesOfTheLastYear()
        ' A new session signs in as tester of hospital H01; the footer bag field shows the Bulk
        ' Sale page came back.
        Dim _page As New PageSession
        Assert.Contains("txtFooterBagNo", _page.Html)
        _page.Click("btnView")
        ' View Previous sets the start date one year back, and the seed sales appear by their
        ' remarks.
        Assert.Equal(Today.AddYears(-1).ToString("dd/MM/yyyy"), _page.Value("txtStDate"))
        Assert.Contains("Monthly transfer", _page.Html)
        Assert.Contains("Surgery", _page.Html)
        ' The page answers with a startup script hiding the View button once the list shows.
        Assert.Contains("$('#btnView').css('display','none');", _page.Html)
    End Sub

    <Fact>
    Public Sub Search_FromALaterStartDate_ListsNone()
        Dim _page As New PageSession
        _page.Click("btnView")
        ' GetBulkSaleList keeps only sales recorded on or after the start date, so starting
        ' tomorrow lists none and the first sale row's view button is missing.
        _page.Click("btSearch", "txtStDate", Today.AddDays(1).ToString("dd/MM/yyyy"))
        Assert.DoesNotContain("RptMasterData$ctl01$imgView", _page.Html)
    End Sub

    ' --- Lookups ---

    <Fact>
    Public Sub Lookups_FindLabTechnicianSupplierBagAndBill()
        Dim _page As New PageSession
        ' "anita" finds technician LT01 by name prefix, case-blind, and an unmatched text reports
        ' a row count of 0.
        Dim _tech = _page.CallMethod("GetLabTech", "text", "anita")
        Assert.Equal({"LT01", "Anita Joseph"}, {_tech("code"), _tech("name")})
        Assert.Equal("0", _page.CallMethod("GetLabTech", "text", "nobody")("rowCount"))

        ' A lower-case "su02" matches supplier SU02's code exactly, returning its name, address
        ' and mobile.
        Dim _supplier = _page.CallMethod("GetSupplier", "text", "su02")
        Assert.Equal({"Red Cross Bank", "4 Station Road", "9847000002"}, {_supplier("name"), _supplier("address"), _supplier("mobile")})
        Assert.Equal("0", _page.CallMethod("GetSupplier", "text", "nobody")("rowCount"))

        ' BB1008 is unsold, so its type, expiry, volume and days left come back; the days are
        ' worked out here as the database does, whole days from today to 15 June 2027.
        Dim _bag = _page.CallMethod("GetBagDetails", "bagno", "BB1008")
        Assert.Equal({"O+", "15/06/2027", "350", (#6/15/2027# - Today).Days.ToString}, {_bag("type"), _bag("expdate"), _bag("volume"), _bag("expdays")})
        ' BB1001 is already in sale 1, so the unsold-bag lookup returns nothing for it.
        Assert.Equal("0", _page.CallMethod("GetBagDetails", "bagno", "BB1001")("rowCount"))

        ' With no serial given, the bill is found by number 101 and its date; the answer carries
        ' the number as 000101, serial 1 and patient text of number, name, age and sex.
        Dim _bill = _page.CallMethod("GetBillDetails", "bmno", "101", "billdate", "01/12/2026")
        Assert.Equal({"000101", "1"}, {_bill("bmno"), _bill("bmcslno")})
        Assert.StartsWith("P1001 - Mary Thomas, 54 /F", CStr(_bill("patdetails")))
        ' The same number a day later matches no bill, since number and date must both match.
        Assert.Equal("0", _page.CallMethod("GetBillDetails", "bmno", "101", "billdate", "02/12/2026")("rowCount"))
    End Sub

    ' --- Bag rows ---

    <Fact>
    Public Sub AddRow_ListsABag_AndWarnsOnNoBagOrTheSameBag()
        Dim _page As New PageSession
        ' The footer's add button with an empty footer warns and adds no row.
        _page.Click(_page.FieldName("imgAdd"))
        Assert.Contains("ShowError('Warning','Please select a blood bag');", _page.Html)
        AddBag(_page, "BB1007")
        Assert.Equal({"BB1007"}, _page.Values("hidBagNo"))
        ' Adding the same bag again warns and leaves the single row in place.
        AddBag(_page, "BB1007")
        Assert.Contains("ShowError('Warning','Bag already added');", _page.Html)
        Assert.Equal({"BB1007"}, _page.Values("hidBagNo"))
    End Sub

    <Fact>
    Public Sub EditDeleteAndClearRow_ChangeTheBags()
        Dim _page As New PageSession
        AddBag(_page, "BB1007")
        AddBag(_page, "BB1008")
        ' The first row's edit button moves BB1007 back into the footer; adding BB1009 then takes
        ' that row's place, so the order becomes BB1009, BB1008.
        _page.Click("RptItemDetails$ctl01$imgView")
        Assert.Equal("BB1007", _page.Value("txtFooterBagNo"))
        AddBag(_page, "BB1009")
        Assert.Equal({"BB1009", "BB1008"}, _page.Values("hidBagNo"))
        _page.Click("RptItemDetails$ctl02$ImgbtnDel")
        Assert.Equal({"BB1009"}, _page.Values("hidBagNo"))
        ' The footer's delete button sits by its add button, so its name is found by swapping the
        ' suffix; it clears the footer fields set just before.
        _page.Click(_page.FieldName("imgAdd").Replace("imgAdd", "ImgbtnDel"), "txtFooterBagNo", "BB1008", "hidFooterBagNo", "BB1008")
        Assert.Equal({"", ""}, {_page.Value("txtFooterBagNo"), _page.Value("hidFooterBagNo")})
    End Sub

    ' --- Save, print, reopen, update ---

    <Fact>
    Public Sub Save_ChecksTheFormFirst()
        Dim _page As New PageSession
        ' Each step adds only the field that clears the previous warning, and earlier values stay
        ' because each post sends back the form as returned, so the steps bring out the page's
        ' checks in order, from entry date to bags.
        Dim _steps = {({"txtEntDate", ""}, "Please select entry date"), ({"txtEntDate", "31/02/2026"}, "Invalid date"),
                      ({"txtEntDate", TodayText}, "Please select lab technician"), ({"hidLabTech", "LT01"}, "Please select supplier"),
                      ({"chkBillNo", "on", "txtBillNo", ""}, "Please Enter Bill No"), ({"txtBillNo", "000101"}, "Please enter remarks"),
                      ({"txtRemarks", "No bags"}, "Please add bags")}
        For Each _step In _steps
            _page.Click("btSave", _step.Item1)
            Assert.Contains("ShowError('Warning','" & _step.Item2 & "');", _page.Html)
        Next
        ' None of the refused saves stored a sale.
        Assert.Empty(Query("SELECT bsc_slno FROM bulk_sale WHERE bsc_remarks = @p", "No bags"))
    End Sub

    <Fact>
    Public Sub SaveNewSale_IsStoredListedAndPrinted()
        Dim _page As New PageSession
        AddBag(_page, "BB1004")
        AddBag(_page, "BB1005")
        _page.Click("btSave", Sale("Ward stock"))
        Assert.Contains("ShowError('Info','Data saved successfully');", _page.Html)
        ' Single asserts that exactly one sale carries these remarks; its serial is read back to
        ' check the bag rows.
        Dim _slno As String = Query("SELECT bsc_slno FROM bulk_sale WHERE bsc_remarks = @p", "Ward stock").Single()
        Assert.Equal({"BB1004", "BB1005"}, Query("SELECT bag_no FROM bulk_sale_bag WHERE bsc_slno = CAST(@p AS integer) ORDER BY bag_no", _slno))
        ' After saving, the page calls LoadBulkDetails with the new serial, today's date and the
        ' session's hospital H01.
        Assert.Contains("LoadBulkDetails('" & _slno & "','" & TodayText & "','H01')", _page.Html)
        _page.Click("btnView")
        Assert.Contains("Ward stock", _page.Html)

        ' The print stub is fetched with those same three values and must list the remarks and
        ' both bags.
        Dim _print As String = _page.Get("/stubs/BulkSaleReport.aspx?slno=" & _slno & "&date=" & TodayText & "&hocode=H01")
        Assert.Contains("Ward stock", _print)
        Assert.Contains("BB1004", _print)
        Assert.Contains("BB1005", _print)
    End Sub

    <Fact>
    Public Sub ReopenedSale_ShowsItsBill_AndSavesItsNewBags()
        Dim _page As New PageSession
        _page.Click("btnView")
        ' The second listed sale is the seed sale "Surgery", serial 2, with technician LT02, bill
        ' 000101 and its single bag BB1003.
        _page.Click("RptMasterData$ctl02$imgView")
        Assert.Equal({"Surgery", "LT02", "000101", "01/12/2026", "1"},
                     {"txtRemarks", "hidLabTech", "txtBillNo", "txtBillDate", "hdnBmcSlno"}.Select(Function(n) _page.Value(n)))
        Assert.Contains("Mary Thomas", _page.Html)
        Assert.Equal({"BB1003"}, _page.Values("hidBagNo"))
        Assert.Contains("updateVisibility();", _page.Html)

        ' Deleting the stored BB1003 and adding BB1006 gives one stored-and-removed row and one
        ' new row; saving updates sale 2, deleting the first and inserting the second.
        _page.Click("RptItemDetails$ctl01$ImgbtnDel")
        AddBag(_page, "BB1006")
        _page.Click("btSave")
        Assert.Contains("ShowError('Info','Data saved successfully');", _page.Html)
        Assert.Equal({"BB1006"}, Query("SELECT bag_no FROM bulk_sale_bag WHERE bsc_slno = 2"))
    End Sub

    <Fact>
    Public Sub Save_RefusesABagSoldInAnotherSale()
        Dim _page As New PageSession
        ' GetBagDetails would not return BB1001, which is in sale 1, so the footer is filled by
        ' hand to get it onto the page.
        _page.Click(_page.FieldName("imgAdd"), "txtFooterBagNo", "BB1001", "hidFooterBagNo", "BB1001", "txtFooterType", "A+",
                    "txtFooterExpDate", "01/03/2027", "txtFooterVolume", "350", "txtFooterDaystoexp", "1")
        _page.Click("btSave", Sale("Sold twice"))
        ' SaveBulkSale's check before any write returns the message naming sale 1, shown as an
        ' error, and no sale with these remarks is stored.
        Assert.Contains("ShowError('Error','Bag BB1001 is already in sale 1');", _page.Html)
        Assert.Empty(Query("SELECT bsc_slno FROM bulk_sale WHERE bsc_remarks = @p", "Sold twice"))
    End Sub

    ' What the page's script does for a typed bag number: the GetBagDetails lookup fills the footer, then the green tick.
    Private Shared Sub AddBag(page As PageSession, bagNo As String)
        ' The footer's hidden bag number comes from the lookup's answer, the visible one from the
        ' typed number.
        Dim _bag = page.CallMethod("GetBagDetails", "bagno", bagNo)
        page.Click(page.FieldName("imgAdd"), "txtFooterBagNo", bagNo, "hidFooterBagNo", CStr(_bag("bagno")), "txtFooterType", CStr(_bag("type")),
                   "txtFooterExpDate", CStr(_bag("expdate")), "txtFooterVolume", CStr(_bag("volume")), "txtFooterDaystoexp", CStr(_bag("expdays")))
    End Sub

    ' A sale's form filled as the lookups fill it.
    Private Shared Function Sale(remarks As String) As String()
        ' Hidden codes carry LT01 and SU02 as the lookups store them, beside the shown names.
        Return {"txtEntDate", TodayText, "txtLabTech", "Anita Joseph", "hidLabTech", "LT01", "txtSupplier", "Red Cross Bank", "hidSupplier", "SU02", "txtRemarks", remarks}
    End Function

    Private Shared Function Query(sql As String, ParamArray values() As String) As List(Of String)
        Using _con As New NpgsqlConnection("Host=127.0.0.1;Database=bloodbank;Username=bloodbank;Password=bloodbank")
            _con.Open()
            Dim _cmd As New NpgsqlCommand(sql, _con)
            If values.Length > 0 Then _cmd.Parameters.AddWithValue("p", values(0))
            Dim _result As New List(Of String)
            Using _reader = _cmd.ExecuteReader()
                While _reader.Read()
                    _result.Add(_reader(0).ToString)
                End While
            End Using
            Return _result
        End Using
    End Function
End Class
