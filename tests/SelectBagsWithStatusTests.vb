''' <summary>
''' The jobs of the Bags With Status page, then the rules of the search, over HTTP against the
''' page that ./start.sh serves, on the data of src/App_Data/BloodBank.xml and hospital H01.
''' </summary>
Public Class SelectBagsWithStatusTests

    ''' <summary>
    ''' Builds the script call that the page renders for a warning, so an assertion can find the
    ''' exact message as a substring of the HTML.
    ''' </summary>
    Private Shared Function Warning(ByVal message As String) As String
        Return "ShowError('Warning','" & message & "');"
    End Function

    <Fact>
    Public Sub OpeningFillsBothListsAndTheDefaultPeriod()
        Dim page As New PageClient
        Assert.Equal({"--Select--", "Ready For Issue", "Whole Blood - Partially Separated", "Whole Blood - Fully Separated", "Expired", "Issued", "Discarded Items"}, page.Options("DRPbagStatus"))
        Assert.Equal({"All", "Whole Blood", "Packed Red Blood Cells", "Fresh Frozen Plasma", "Platelet Concentrate"}, page.Options("DRPcomponent"))
        ' The default period depends on today's day: after the 15th it runs from the first of this
        ' month to today; otherwise it covers the whole of last month. For example, on the 10th,
        ' From is the first of last month and To is the day before this month's first.
        Dim firstOfMonth As New Date(Today.Year, Today.Month, 1)
        Dim fromDate As Date = If(Today.Day > 15, firstOfMonth, firstOfMonth.AddMonths(-1))
        Dim toDate As Date = If(Today.Day > 15, Today, firstOfMonth.AddDays(-1))
        Assert.Equal(fromDate.ToString("dd/MM/yyyy"), page.Fields()("txtFRMdate"))
        Assert.Equal(toDate.ToString("dd/MM/yyyy"), page.Fields()("txtTOdate"))
    End Sub

    <Fact>
    Public Sub ChangingTheStatusSetsTheComponentAndTheDates()
        Dim page As New PageClient
        ' The tests expect "M" to lock the component list on WB, disable it and leave out the date
        ' boxes. "R" also drops the date boxes, but it frees the list and hides the thtdEC cells.
        page.ChooseStatus("M")
        Assert.Equal("WB", page.Fields()("DRPcomponent"))
        Assert.Contains("aspNetDisabled", Regex.Match(page.Html, "<select name=""DRPcomponent""[^>]*>").Value)
        Assert.DoesNotContain("id=""txtFRMdate""", page.Html)
        Assert.DoesNotContain("$('.thtdEC').css('display','none');", page.Html)
        page.ChooseStatus("F")
        Assert.Equal("WB", page.Fields()("DRPcomponent"))
        Assert.Contains("id=""txtFRMdate""", page.Html)
        page.ChooseStatus("R")
        Assert.DoesNotContain("id=""txtFRMdate""", page.Html)
        Assert.Equal("All", page.Fields()("DRPcomponent"))
        Assert.DoesNotContain("aspNetDisabled", Regex.Match(page.Html, "<select name=""DRPcomponent""[^>]*>").Value)
        Assert.Contains("$('.thtdEC').css('display','none');", page.Html)
        page.ChooseStatus("E")
        Assert.Equal("All", page.Fields()("DRPcomponent"))
        Assert.DoesNotContain("aspNetDisabled", Regex.Match(page.Html, "<select name=""DRPcomponent""[^>]*>").Value)
        Assert.Contains("id=""txtFRMdate""", page.Html)
    End Sub

    <Fact>
    Public Sub SearchShowsTheBagsOfTheStatusInThePeriod()
        Dim page As New PageClient
        page.ChooseStatus("I")
        ' The Issued bags are filtered on their stocked date.
        page.Search("03/11/2026", "30/11/2026")
        Assert.Equal({"PR1003", "WB1005"}, page.Bags())
        Assert.Contains("Issued to ward 4", page.Html)
        ' The search's upper bound is the day after To, at midnight, so a bag stocked at 11:45 PM
        ' on the To day still falls inside the period.
        Assert.Contains("30/11/2026 11:45 PM", page.Html)
    End Sub

    <Fact>
    Public Sub SearchWarnsOfNoStatusBadDatesAndNoRows()
        Dim page As New PageClient
        page.Search("01/11/2026", "30/11/2026")
        Assert.Contains(Warning("Bag status type not selected"), page.Html)
        page.ChooseStatus("E")
        ' The 31st of February fails TryParseExact because it is not a real date, even though it
        ' fits dd/MM/yyyy.
        page.Search("31/02/2026", "30/11/2026")
        Assert.Contains(Warning("Invalid from date"), page.Html)
        page.Search("01/11/2026", "abc")
        Assert.Contains(Warning("Invalid to date"), page.Html)
        page.Search("01/01/2020", "31/01/2020")
        Assert.Empty(page.Bags())
        Assert.Contains("No data exists as per activated search", page.Html)
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheChoicesAndTheRows()
        Dim page As New PageClient
        page.ChooseStatus("E")
        page.Search("01/10/2026", "31/12/2026", "DRPcomponent", "PC")
        Assert.NotEmpty(page.Bags())
        ' Sends the Clear button's name and caption as a submit button would, which resets every
        ' choice and empties the repeater.
        page.Post("btnRptrClear", "Clear [Alt+C]")
        Assert.Equal("--Select--", page.Fields()("DRPbagStatus"))
        Assert.Equal("All", page.Fields()("DRPcomponent"))
        Assert.Equal("", page.Fields()("txtFRMdate"))
        Assert.Equal("", page.Fields()("txtTOdate"))
        Assert.Empty(page.Bags())
    End Sub

    <Fact>
    Public Sub ShowComponentsListsTheBagsSeparatedFromTheWholeBloodBag()
        Dim page As New PageClient
        page.ChooseStatus("F")
        page.Search("01/11/2026", "30/11/2026")
        Assert.Equal({"WB1003"}, page.Bags())
        ' An image button posts its click coordinates as .x and .y fields; ctl01 is the repeater's
        ' first row.
        page.Post("rptBloodBagStock$ctl01$imgView.x", "5", "rptBloodBagStock$ctl01$imgView.y", "5")
        Dim table As String = page.Fields()("hiddivcontent")
        ' Each component row repeats the whole blood bag number in its own column, so three
        ' components give three matches.
        Assert.Equal(3, Regex.Matches(table, "WB1003").Count)
        ' Skipping WB numbers leaves only the component bags, in the order the Bags table holds
        ' them.
        Assert.Equal({"PR1003", "FF1003", "PC1003"}, Regex.Matches(table, "\b(?!WB)[A-Z]{2}\d{4}\b").Select(Function(m) m.Value))
        Assert.Contains("Platelet Concentrate", table)
        Assert.Contains("$(document).ready(function() {   callComponentsDialog();});", page.Html)
        page.Search("01/12/2026", "31/12/2026")
        Assert.Equal({"WB1004"}, page.Bags())
    End Sub

    <Fact>
    Public Sub ExportSendsTheGridAsBagStatusXls()
        Dim page As New PageClient
        ' Exporting before any search finds an empty grid and only warns.
        page.Post("btnExportToExcel", "Clear")
        Assert.Contains(Warning("No data exists for exporting to excel"), page.Html)
        page.ChooseStatus("I")
        page.Search("03/11/2026", "30/11/2026")
        ' The response here is the file itself, so Html holds the exported grid rather than the
        ' page, with no form around it.
        page.Post("btnExportToExcel", "Clear")
        Assert.Equal("BagStatus.xls", page.Response.Content.Headers.ContentDisposition.FileName)
        ' The status column holds the chosen status text, not the bag's stored code, so both rows
        ' read Issued.
        Assert.Equal(2, Regex.Matches(page.Html, "<td align=""left"">Issued</td>").Count)
        Assert.Contains("WB1005", page.Html)
        Assert.DoesNotContain("<form", page.Html)
    End Sub

    <Fact>
    Public Sub DiscardedItemsShowWhenAndByWhom()
        Dim page As New PageClient
        ' Discarded Items is matched on its text and filtered on the discard date; bags without a
        ' discard date never appear.
        page.ChooseStatus("Discarded Items")
        page.Search("01/11/2026", "31/12/2026")
        Assert.Equal({"WB1007", "PC1008"}, page.Bags())
        Assert.Contains("Dr. Anita Rao", page.Html)
        Assert.Contains("Joseph Mathew", page.Html)
        Assert.DoesNotContain("hideclass", page.Html)
        ' Narrowing the period to December drops WB1007, because its discard date falls before
        ' that month.
        page.Search("01/12/2026", "31/12/2026")
        Assert.Equal({"PC1008"}, page.Bags())
    End Sub

    <Fact>
    Public Sub TheComponentNarrowsTheSearch()
        Dim page As New PageClient
        page.ChooseStatus("E")
        page.Search("01/10/2026", "31/12/2026", "DRPcomponent", "PC")
        ' Passing a component code keeps only the bags stored with that COMPNTCODE.
        Assert.Equal({"PC1003", "PC1004"}, page.Bags())
    End Sub

    <Fact>
    Public Sub ThePeriodTakesInItsFirstAndLastDaysAndNoMore()
        Dim page As New PageClient
        page.ChooseStatus("I")
        ' From is compared at midnight, so a bag stocked on the 3rd is outside a period that
        ' starts on the 4th.
        page.Search("04/11/2026", "30/11/2026")
        Assert.Equal({"WB1005"}, page.Bags())
        page.Search("03/11/2026", "29/11/2026")
        Assert.Equal({"PR1003"}, page.Bags())
    End Sub

    <Fact>
    Public Sub ReadyAndPartialStatusesShowTheHospitalsBagsWhateverTheDates()
        Dim page As New PageClient
        page.ChooseStatus("R")
        ' The search sends no dates, because statuses whose text contains "ready" or "partial"
        ' list the hospital's bags of that status whatever their stocked dates.
        page.Post("__EVENTTARGET", "btnRptrSearch")
        Assert.Equal({"FF1001", "PR1002", "FF1003", "FF1004"}, page.Bags())
        page.ChooseStatus("M")
        page.Post("__EVENTTARGET", "btnRptrSearch")
        Assert.Equal({"WB1001", "WB1002"}, page.Bags())
    End Sub
End Class
