Imports Xunit

' Stock lists for issue and return, alternates, item master enquiry and the re-order report.
Public Class StockTests
    <Fact>
    Public Sub PS_GetMedicineListListsTheItemsOnHandInTheStoresDecimals()
        Dim user As New Page()
        ' The session counter is set to S2 first; the S2 listing must hold no CALPOL, and the
        ' counter is moved to S1 before the later searches.
        user.Ask("PS_SetMHCode", "MH_Code", "MH1", "CounterCode", "S2", "countername", "SURGICAL")
        ' Word "a" matches both PARACETAMOL and AMOXYCILLIN. The first assertion pins every
        ' argument of the SelectMedicine call, with the two prices written to two decimals.
        Dim answer As String = user.Ask("PS_GetMedicineList", "Word", "a", "StCode", "S2")
        Assert.Contains("SelectMedicine('PARACETAMOL 500 TAB','IT1', 'PCM500', 'TAB','MC1','40','P','10.00','20.00','TAB','UN1','' ,'N','Y','Y','10','5','50' );", answer)
        Assert.Contains("'AMOXYCILLIN 250 CAP','IT3'", answer)
        Assert.DoesNotContain("CALPOL", answer)
        user.Ask("PS_SetMHCode", "MH_Code", "MH1", "CounterCode", "S1", "countername", "MAIN")
        ' A search word that opens with a bracket must still find CROCIN (DS) SYRUP.
        Assert.Contains("'CROCIN (DS) SYRUP','IT5'", user.Ask("PS_GetMedicineList", "Word", "(ds", "StCode", "S1"))
        ' Each double quote in the description comes back as a backslash followed by &quot; inside
        ' the quoted SelectMedicine argument.
        Assert.Contains("SelectMedicine('GAUZE SWAB 4\&quot; X 4\&quot;','IT6', 'GZ4',", user.Ask("PS_GetMedicineList", "Word", "gauze", "StCode", "S1"))
    End Sub

    <Fact>
    Public Sub PS_GetAltMedicineListListsTheOtherItemsOfTheGeneric()
        ' Asks for alternates of IT1, so IT1 itself, PARACETAMOL, must be left out. Txid t1 comes
        ' back as the last SelectMedicine argument, and "tab" is wrapped in Mark and </span>
        ' within the shown name.
        Dim answer As String = New Page().Ask("PS_GetAltMedicineList", "Word", "tab", "StCode", "S1", "Txid", "t1", "itemcode", "IT1")
        Assert.Contains("SelectMedicine('CALPOL 650 TAB','IT2', 'CAL650', 'TAB','MC1','20','P','15.00','30.00','TAB','UN1','' ,'N','Y','Y','15','2','30','t1' );"">CALPOL 650 " & Mark & "TAB</span>(CAL650)", answer)
        Assert.DoesNotContain("PARACETAMOL", answer)
        ' An empty Word for item IT4 gives the not-found text rather than a list.
        Assert.Contains("No data found", New Page().Ask("PS_GetAltMedicineList", "Word", "", "StCode", "S1", "Txid", "t1", "itemcode", "IT4"))
        ' Mark wraps "(DS" as typed, bracket included, and the closing bracket stays outside the
        ' span.
        Assert.Contains("CROCIN " & Mark & "(DS</span>) SYRUP(CRO-DS)", New Page().Ask("PS_GetAltMedicineList", "Word", "(ds", "StCode", "S1", "Txid", "t1", "itemcode", "IT1"))
    End Sub

    <Fact>
    Public Sub PS_GetStoreMedStockListByDescription()
        ' With Mode empty, "para" is matched against the description, so Mark falls at the start
        ' of the name and the stock figure 100.00 follows in an italic right-floated tag.
        Dim answer As String = New Page().Ask("PS-GetStoreMedStockList", "StoreCode", "S1", "MgCode", "", "searchval", "para", "Mode", "", "ReqHoCode", "MH1", "FromStCode", "S2")
        ' SOQ 110: the requesting store S2 holds 40 of its maximum 150; ORGQOH: those 40
        Assert.Contains("InsertMedDetailsStore('PARACETAMOL 500 TAB','IT1','PCM500','MC1','TABLETS','110.00','TAB','5','10' ,'N','40.00');"">" & Mark & "PARA</span>CETAMOL 500 TAB <i style=""padding-left:10px; float:right""> 100.00</i>", answer)
        Assert.DoesNotContain("CALPOL", answer)
    End Sub

    <Fact>
    Public Sub PS_GetStoreMedStockListByAliasInACategory()
        ' Mode "A" matches the alias, so Mark wraps the C of CAL650, and PCM500 also matches
        ' because it contains a C. With FromStCode empty, both trailing quantity arguments come
        ' back as 0.00.
        Dim answer As String = New Page().Ask("PS-GetStoreMedStockList", "StoreCode", "S1", "MgCode", "MC1", "searchval", "c", "Mode", "A", "ReqHoCode", "MH1", "FromStCode", "")
        Assert.Contains("'CALPOL 650 TAB','IT2','CAL650','MC1','TABLETS','0.00','TAB','2','15' ,'N','0.00');"">" & Mark & "C</span>AL650</a>", answer)
        Assert.Contains("'PCM500'", answer)
        Assert.DoesNotContain("GLV", answer)
        ' Category MC2 gives the singular "No Item Found" text, whereas the return list below uses
        ' "No Items Found".
        Assert.Contains("No Item Found on Selected Store", New Page().Ask("PS-GetStoreMedStockList", "StoreCode", "S1", "MgCode", "MC2", "searchval", "c", "Mode", "A", "ReqHoCode", "MH1", "FromStCode", ""))
    End Sub

    <Fact>
    Public Sub PS_GetStoreRetMedStockListListsWhatTheOutletHolds()
        ' Lists what outlet OU2 holds for return to S1; the leading 'Y' and the category name ride
        ' in the InsertMedReturnDetailsStore call.
        Dim answer As String = New Page().Ask("PS_GetStoreRetMedStockList", "StoreCode", "S1", "OuCode", "OU2", "Mode", "", "MgCode", "", "searchval", "tab")
        Assert.Contains("InsertMedReturnDetailsStore('Y','PARACETAMOL 500 TAB','IT1','PCM500','MC1','TABLETS');"">PARACETAMOL 500 " & Mark & "TAB</span>", answer)
        Assert.DoesNotContain("CALPOL", answer)
        ' The same outlet against store S2 with "cal" finds nothing.
        Assert.Contains("No Items Found on Selected Store", New Page().Ask("PS_GetStoreRetMedStockList", "StoreCode", "S2", "OuCode", "OU2", "Mode", "", "MgCode", "", "searchval", "cal"))
    End Sub

    <Fact>
    Public Sub PS_GetCategoryOfAnOutletsItems()
        ' Takes the same fields as the return list; outlet OU1, category MC1 and "cal" must give
        ' the CALPOL return call and leave out PARACETAMOL.
        Dim answer As String = New Page().Ask("PS_GetCategory", "StoreCode", "S1", "OuCode", "OU1", "Mode", "", "MgCode", "MC1", "searchval", "cal")
        Assert.Contains("InsertMedReturnDetailsStore('Y','CALPOL 650 TAB','IT2','CAL650','MC1','TABLETS');", answer)
        Assert.DoesNotContain("PARACETAMOL", answer)
    End Sub

    <Fact>
    Public Sub PS_ItemMasterEnquiry()
        Dim answer As String = New Page().Ask("PS_ItemMasterEnquiry", "ItCode", "IT1", "StCode", "S1")
        For Each value As String In {"IT1", "PARACETAMOL 500 TAB", "DRUG", "TABLETS", "ANALGESICS", "TABLET", "Batch Item", "20.00", "10.00", "MAIN STORE", "PARACETAMOL"}
            ' Closing each value with </td> makes it match a whole table cell, so text inside a
            ' longer cell does not pass.
            Assert.Contains(">" & value & "</td>", answer)
        Next
        ' An unknown item code must give a fully empty answer, not an empty table.
        Assert.Equal("", New Page().Ask("PS_ItemMasterEnquiry", "ItCode", "NONE", "StCode", "S1"))
    End Sub

    <Fact>
    Public Sub ReorderListAgainstTheMaximumAndBothLevels()
        Dim user As New Page()
        user.Ask("PS_SetMHCode", "MH_Code", "MH1", "CounterCode", "S1", "countername", "MAIN")
        ' The min and max flags choose the report: max alone titles it MAXIMUM and lists both
        ' tablets but not GLOVES for the session counter S1.
        Dim max As String = user.Ask("ReorderList", "min", "0", "max", "1")
        Assert.Contains("MAXIMUM RE-ORDER LEVEL REPORT FOR MAIN", max)
        Assert.Contains("<td>PARACETAMOL 500 TAB</td>", max)
        Assert.Contains("<td>CALPOL 650 TAB</td>", max)
        Assert.DoesNotContain("GLOVES", max)
        Dim minimum As String = user.Ask("ReorderList", "min", "1", "max", "0")
        ' The minimum report for S1 must leave out PARACETAMOL, unlike the maximum report above.
        Assert.DoesNotContain("PARACETAMOL", minimum)
        Dim both As String = user.Ask("ReorderList", "min", "1", "max", "1")
        ' With both flags set, two right-aligned cells must follow each other separated by a bare
        ' line feed, so this check depends on the page's line endings.
        Assert.Contains("<td align='right'> 50.00</td>" & vbLf & "<td align='right'>200.00</td>", both)
    End Sub
End Class
