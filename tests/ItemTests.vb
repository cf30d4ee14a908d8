Imports Xunit

' Item searches: the item master with the store's stock, and its filters.
Public Class ItemTests
    ''' <summary>
    ''' Para matches the description's start, and the mark keeps the row's upper case. After
    ''' description and code, the values follow the comment below: 100.00 stock in this store
    ''' against 140.00 in all stores, and a re-order level of 50.00.
    ''' </summary>
    <Fact>
    Public Sub INPN_GetMedicineGivesTheStockFigures()
        Dim answer As String = New Page().Ask("INPN_GetMedicine", "stcode", "S1", "Word", "para")
        ' unit, store batch stock, outlet stock, sold, last purchase rate, all stores, re-order level
        Assert.Contains("SelectMedicine('PARACETAMOL 500 TAB','IT1','TABLET','100.00','18.00','10.00','10.00','140.00','50.00');"">" & Mark & "PARA</span>CETAMOL", answer)
        Assert.Contains("<i>TAB</i> <i style=""padding-left:10px; float:right""> 100.00</i>", answer)
        Assert.DoesNotContain("CALPOL", answer)
    End Sub

    ''' <summary>
    ''' An empty word with medtype IY2 lists only that type, so the gloves appear and Paracetamol
    ''' does not.
    ''' </summary>
    <Fact>
    Public Sub INPN_GetMedicineOfAType()
        Dim answer As String = New Page().Ask("INPN_GetMedicine", "stcode", "S1", "Word", "", "medtype", "IY2")
        Assert.Contains("'SURGICAL GLOVES','IT4'", answer)
        Assert.DoesNotContain("PARACETAMOL", answer)
    End Sub

    <Fact>
    Public Sub INPN_GetPurchaseorderMedicineDetailsOfASupplierOrAPurchase()
        Dim bySupplier As String = New Page().Ask("INPN_GetPurchaseorderMedicineDetails", "Word", "a", "stcode", "S1", "SuCode", "SU1")
        Assert.Contains("SelectMedicine('PARACETAMOL 500 TAB','IT1', 'PCM500', 'TAB','MC1','100.00','P','10.00','20.00','TAB','UN1','CIPLA LTD' ,'N','Y','Y','6.00','6.00','GST 12 PERCENT','TX1','N','12.00','12.00', '12.00', '0.00');", bySupplier)
        Assert.Contains("'AMOXYCILLIN 250 CAP','IT3'", bySupplier)
        Assert.DoesNotContain("CALPOL", bySupplier)
        Dim byPurchase As String = New Page().Ask("INPN_GetPurchaseorderMedicineDetails", "Word", "a", "stcode", "S1", "PucSlno", "PO2")
        Assert.Contains("'CALPOL 650 TAB','IT2'", byPurchase)
        Assert.DoesNotContain("PARACETAMOL", byPurchase)
        Dim bracket As String = New Page().Ask("INPN_GetPurchaseorderMedicineDetails", "Word", "(ds", "stcode", "S1")
        Assert.Contains("'UN1','DR. REDDY\u0027S LABS' ,'N'", bracket)
        Assert.Contains("CROCIN " & Mark & "(DS</span>) SYRUP &nbsp;  (CRO-DS)", bracket)
    End Sub

    ''' <summary>
    ''' Only the alias is searched and marked, so PCM500 is absent. The word cro reaches the Crocin
    ''' row through its alias CRO-DS.
    ''' </summary>
    <Fact>
    Public Sub INPN_GetPurchaseorderMedicineDetailsCodeGivesTheBoxQuantity()
        Dim answer As String = New Page().Ask("INPN_GetPurchaseorderMedicineDetailsCode", "Word", "cal", "stcode", "S1", "SuCode", "")
        Assert.Contains("SelectMedicineCode('CALPOL 650 TAB','IT2', 'CAL650', 'TAB','MC1','20.00','P','15.00','30.00','TAB','UN1','SUN PHARMA' ,'N','Y','Y','15','2','30','2.50','2.50','0.00' );"">" & Mark & "CAL</span>650", answer)
        Assert.DoesNotContain("PCM500", answer)
        Dim apostrophe As String = New Page().Ask("INPN_GetPurchaseorderMedicineDetailsCode", "Word", "cro", "stcode", "S1", "SuCode", "")
        Assert.Contains("'TAB','UN1','DR. REDDY\u0027S LABS' ,'N'", apostrophe)
    End Sub

    ''' <summary>
    ''' Para inside the surgical category yields the No Data Found list. The gauze double quote
    ''' becomes \&amp;quot; in the call and &amp;quot; in the link text.
    ''' </summary>
    <Fact>
    Public Sub PS_DamageItemOfACategory()
        Dim answer As String = New Page().Ask("PS_DamageItem", "Word", "s", "stcode", "S1", "catName", "surgical items")
        Assert.Contains("SelectMedicine('SURGICAL GLOVES','IT4', 'GLV', 'SUR','MC2','500.00'", answer)
        Assert.DoesNotContain("PARACETAMOL", answer)
        Assert.Contains("No Data Found", New Page().Ask("PS_DamageItem", "Word", "para", "stcode", "S1", "catName", "surgical items"))
        Dim quoted As String = New Page().Ask("PS_DamageItem", "Word", "gauze", "stcode", "S1", "catName", "")
        Assert.Contains("SelectMedicine('GAUZE SWAB 4\&quot; X 4\&quot;','IT6', 'GZ4',", quoted)
        Assert.Contains("GAUZE</span> SWAB 4&quot; X 4&quot;</a>", quoted)
    End Sub

    ''' <summary>
    ''' At S1, supplier SU2 does not narrow the list: Paracetamol, an SU1 item elsewhere, still
    ''' appears, and Amoxycillin is absent only because its description lacks tab. Tax code, tax
    ''' name, a flag and 12.00 follow the fifteen common values.
    ''' </summary>
    <Fact>
    Public Sub STK_GetItemsForStockAdjustmentListsTheStoresItems()
        Dim user As New Page()
        user.Ask("PS_SetMHCode", "MH_Code", "MH1", "CounterCode", "S1", "countername", "MAIN")
        Dim answer As String = user.Ask("STK_GetItemsForStockAdjustment", "Word", "tab", "stcode", "S1", "supCode", "SU2")
        Assert.Contains("SelectMedicine('PARACETAMOL 500 TAB','IT1', 'PCM500', 'TAB','MC1','100.00','P','10.00','20.00','TAB','UN1','CIPLA LTD' ,'N','Y','Y','TX1','GST 12 PERCENT','N','12.00' );", answer)
        Assert.Contains("'CALPOL 650 TAB','IT2'", answer)
        Assert.DoesNotContain("AMOXYCILLIN", answer)
        Dim bracket As String = user.Ask("STK_GetItemsForStockAdjustment", "Word", "(ds", "stcode", "S1", "supCode", "")
        Assert.Contains("'UN1','DR. REDDY\u0027S LABS' ,'N'", bracket)
        Assert.Contains("CROCIN " & Mark & "(DS</span>) SYRUP(CRO-DS)", bracket)
    End Sub

    ''' <summary>
    ''' At S2 the supplier does narrow the list: SU1 gives its two items, and SU2 gives the
    ''' item-listing message.
    ''' </summary>
    <Fact>
    Public Sub STK_GetItemsForStockAdjustmentListsTheSuppliersItemsWhenTheStoreSaysSo()
        Dim user As New Page()
        user.Ask("PS_SetMHCode", "MH_Code", "MH1", "CounterCode", "S2", "countername", "SURGICAL")
        Dim answer As String = user.Ask("STK_GetItemsForStockAdjustment", "Word", "", "stcode", "S2", "supCode", "SU1")
        Assert.Contains("'PARACETAMOL 500 TAB','IT1'", answer)
        Assert.Contains("'AMOXYCILLIN 250 CAP','IT3'", answer)
        Assert.Contains("No Data Found, Check whether Item mapped based on Item Listing parameter", user.Ask("STK_GetItemsForStockAdjustment", "Word", "", "stcode", "S2", "supCode", "SU2"))
    End Sub

    ''' <summary>
    ''' Type CAT returns category links and Type MED returns item links. McCode MC2 confines items
    ''' to that category, an empty McCode allows any, and the alias is appended in brackets.
    ''' </summary>
    <Fact>
    Public Sub PS_GetMedicineDetailsByCategoryAndByItem()
        Dim categories As String = New Page().Ask("PS_GetMedicineDetails", "Word", "tab", "StCode", "S1", "OuCode", "OU1", "Type", "CAT", "McCode", "")
        Assert.Contains("SelectCategory('TAB','MC1');", categories)
        Assert.DoesNotContain("SUR", categories)
        Dim items As String = New Page().Ask("PS_GetMedicineDetails", "Word", "g", "StCode", "S1", "OuCode", "OU1", "Type", "MED", "McCode", "MC2")
        Assert.Contains("SelectMedicine('SURGICAL GLOVES','IT4', 'SUR','MC2','500.00','Y','N' );", items)
        Assert.DoesNotContain("PARACETAMOL", items)
        Dim quoted As String = New Page().Ask("PS_GetMedicineDetails", "Word", "gauze", "StCode", "S1", "OuCode", "OU1", "Type", "MED", "McCode", "")
        Assert.Contains("SelectMedicine('GAUZE SWAB 4\&quot; X 4\&quot;','IT6', 'SUR','MC2','25.00','Y','N' );"">" & Mark & "GAUZE</span> SWAB 4&quot; X 4&quot;(GZ4)", quoted)
    End Sub

    ''' <summary>
    ''' Amx occurs only in the alias AMX250, so the description stays unmarked.
    ''' </summary>
    <Fact>
    Public Sub GetItemforCommonSearch()
        Dim answer As String = New Page().Ask("GetItemforCommonSearch", "Word", "amx", "stcode", "S1")
        Assert.Contains("InsertMedicine('AMOXYCILLIN 250 CAP','IT3');"">AMOXYCILLIN 250 CAP&nbsp; ( " & Mark & "AMX</span>250)", answer)
        Assert.DoesNotContain("PARACETAMOL", answer)
    End Sub

    ''' <summary>
    ''' Only the alias is matched, and CAL650 does not contain pcm.
    ''' </summary>
    <Fact>
    Public Sub GetItemCodeforCommonSearch()
        Dim answer As String = New Page().Ask("GetItemCodeforCommonSearch", "Word", "pcm", "stcode", "S1")
        Assert.Contains("InsertMedicineCode('PCM500','IT1');"">" & Mark & "PCM</span>500", answer)
        Assert.DoesNotContain("CAL650", answer)
    End Sub
End Class
