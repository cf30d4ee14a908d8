Imports Xunit

' Stores, outlets, clinics, store issues and pending stock.
Public Class StoreTests
    <Fact>
    Public Sub INPN_GetOutletListsTheOutletsOfTheSessionsHospital()
        Dim user As New Page()
        ' The outlet list follows the hospital stored in the session by PS_SetMHCode, not a
        ' request field, so switching to MH1 later changes the results.
        user.Ask("PS_SetMHCode", "MH_Code", "MH2", "CounterCode", "S3", "countername", "NORTH")
        Dim answer As String = user.Ask("INPN_GetOutlet", "Word", "pharmacy")
        Assert.Contains("SelectOutlet('NORTH PHARMACY','OU3');"">NORTH " & Mark & "PHARMACY</span>", answer)
        Assert.DoesNotContain("CASUALTY", answer)
        ' The word is matched as typed, and the name is encoded.
        user.Ask("PS_SetMHCode", "MH_Code", "MH1", "CounterCode", "S1", "countername", "MAIN")
        ' The ampersand in the name comes back as &amp;, and the bracketed word "(24" is marked as
        ' typed.
        Assert.Contains("SelectOutlet('DAY CARE (24 HRS) &amp; OPD','OU4');"">DAY CARE " & Mark & "(24</span> HRS) &amp; OPD", user.Ask("INPN_GetOutlet", "Word", "(24"))
    End Sub

    <Fact>
    Public Sub ST_GetOutletGivesTheTransferClinicsName()
        ' Each SelectOutlet call carries six arguments, ending with a hospital code and clinic
        ' name; for MH2 only NORTH PHARMACY appears, naming MH1 and MAIN CLINIC.
        Dim answer As String = New Page().Ask("ST_GetOutlet", "Word", "pharmacy", "MhCode", "MH2")
        Assert.Contains("SelectOutlet('NORTH PHARMACY','OU3','Y','PH','MH1','MAIN CLINIC');", answer)
        Assert.DoesNotContain("CASUALTY", answer)
        ' MhCode "0" widens the search to every hospital; the outlet whose third argument is N
        ' comes back with an empty hospital code and clinic name.
        Dim everyHospital As String = New Page().Ask("ST_GetOutlet", "Word", "pharmacy", "MhCode", "0")
        Assert.Contains("'CASUALTY PHARMACY','OU1','Y','PH','MH2','NORTH CLINIC'", everyHospital)
        Assert.Contains("'WARD PHARMACY','OU2','N','WD','',''", everyHospital)
    End Sub

    <Fact>
    Public Sub ST_GetOutletSRD()
        ' OutletCode takes a hospital code here: WARD PHARMACY is found under MH1, while MH2 gives
        ' "No data found".
        Dim answer As String = New Page().Ask("ST_GetOutletSRD", "Word", "ward", "OutletCode", "MH1")
        Assert.Contains("SelectOutlet('WARD PHARMACY','OU2','N');"">" & Mark & "WARD</span> PHARMACY", answer)
        Assert.DoesNotContain("CASUALTY", answer)
        Assert.Contains("No data found", New Page().Ask("ST_GetOutletSRD", "Word", "ward", "OutletCode", "MH2"))
    End Sub

    <Fact>
    Public Sub GetClinicListsEveryClinicAndMarksTheWord()
        ' Every clinic is listed whatever the word, but only the clinic whose name matches gets
        ' Mark.
        Dim answer As String = New Page().Ask("GetClinic", "Word", "north")
        Assert.Contains("SetClinic('MAIN CLINIC','MH1' );"">MAIN CLINIC</a>", answer)
        Assert.Contains("SetClinic('NORTH CLINIC','MH2' );"">" & Mark & "NORTH</span> CLINIC", answer)
    End Sub

    <Fact>
    Public Sub ST_GetStoresLeavesOutTheGivenStore()
        ' MAIN STORE matches "store" but is left out because it is St_Code S1, and NORTH STORE is
        ' missing because it is not a store of MH1.
        Dim answer As String = New Page().Ask("ST_GetStores", "Word", "store", "MhCode", "MH1", "St_Code", "S1")
        Assert.Contains("SelectStore('SURGICAL STORE','S2');"">SURGICAL " & Mark & "STORE</span>", answer)
        Assert.DoesNotContain("MAIN STORE", answer)
        Assert.DoesNotContain("NORTH STORE", answer)
        ' A word opening with a bracket is matched literally, and Mark wraps "(ANNEX" with the
        ' closing bracket left after the span.
        Dim bracket As String = New Page().Ask("ST_GetStores", "Word", "(annex", "MhCode", "MH1", "St_Code", "S1")
        Assert.Contains("SelectStore('DRUG STORE (ANNEX)','S4');"">DRUG STORE " & Mark & "(ANNEX</span>)", bracket)
    End Sub

    <Fact>
    Public Sub ST_GetStoresList()
        ' With St_Code empty, only stores whose names match "main" are listed.
        Dim answer As String = New Page().Ask("ST_GetStoresList", "Word", "main", "MhCode", "MH1", "St_Code", "")
        Assert.Contains("SelectStore('MAIN STORE','S1');"">" & Mark & "MAIN</span> STORE", answer)
        Assert.DoesNotContain("SURGICAL", answer)
    End Sub

    <Fact>
    Public Sub StoreIssueSearchByNumberAndByDate()
        ' Searching by number alone: ISS/001 carries its key SI1 in the data-sislno attribute of a
        ' hidden input, and the issuing outlet's name fills its own cell.
        Dim byNumber As String = New Page().Ask("StoreIssueSearch", "stcode", "S1", "isno", "001", "issueDate", "")
        Assert.Contains("ISS/001<input id='hdnsislno' type='hidden'  data-sislno='SI1'", byNumber)
        Assert.Contains("<td  class='TAL'>05/10/2026</td>", byNumber)
        Assert.Contains("<td  class='TAL'>CASUALTY PHARMACY</td>", byNumber)
        Assert.DoesNotContain("ISS/002", byNumber)
        ' Searching by date alone, with isno empty, must keep only the issue of that day.
        Dim byDate As String = New Page().Ask("StoreIssueSearch", "stcode", "S1", "isno", "", "issueDate", "05/10/2026")
        Assert.Contains("ISS/001", byDate)
        Assert.DoesNotContain("ISS/002", byDate)
        Assert.DoesNotContain("ISS/003", byDate)
        ' An unknown issue number gives "No Bills !" instead of a table.
        Assert.Contains("No Bills !", New Page().Ask("StoreIssueSearch", "stcode", "S1", "isno", "009", "issueDate", ""))
    End Sub

    <Fact>
    Public Sub PS_PendingStockCountsTheBatchesAgainstTheDate()
        ' Pending batches of MH1 are weighed against the given date; P1 must be listed and P5 must
        ' not.
        Dim answer As String = New Page().Ask("PS_PendingStock", "hocode", "MH1", "Date", "15/06/2026")
        Assert.Contains("<td>P1 </td>", answer)
        Assert.DoesNotContain("P5", answer)
        ' The SummaryCount values are read in page order, so the expected array also fixes the
        ' order in which the summary boxes are written.
        Dim counts = System.Text.RegularExpressions.Regex.Matches(answer, "<div class='SummaryCount'>(\d+)</div>")
        Assert.Equal({"1", "1", "2", "4"}, counts.Cast(Of System.Text.RegularExpressions.Match).Select(Function(m) m.Groups(1).Value).ToArray())
    End Sub
End Class
