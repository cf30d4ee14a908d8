Imports Xunit

' Master look-ups: each lists the rows whose description holds the word, with the word marked.
Public Class MasterTests
    ''' <summary>
    ''' GST Y adds the supplier's GST number after currency, terms, exchange rate and a flag, and
    ''' Ctrl c1 is echoed as the third argument.
    ''' </summary>
    <Fact>
    Public Sub INPN_GetSupplierListsSuppliersWithCurrencyAndGst()
        Dim answer As String = New Page().Ask("INPN_GetSupplier", "Word", "acme", "Ctrl", "c1", "GST", "Y")
        Assert.Contains("SelectSupplier('ACME PHARMA','SU1','c1','RUPEE','INR','7 DAYS','1.0000','N','29ABCDE1234F1Z5');"">" & Mark & "ACME</span> PHARMA", answer)
        Assert.DoesNotContain("GLOBAL MEDS", answer)
    End Sub

    ''' <summary>
    ''' ItCode IT2 limits the list to that item's suppliers even with an empty word; here the last
    ''' value is empty.
    ''' </summary>
    <Fact>
    Public Sub INPN_GetSupplierWithAnItemListsThatItemsSuppliersOnly()
        Dim answer As String = New Page().Ask("INPN_GetSupplier", "Word", "", "Ctrl", "c1", "itCode", "IT2")
        Assert.Contains("'GLOBAL MEDS','SU2','c1','DOLLAR','USD','30 DAYS','83.5000','Y',''", answer)
        Assert.DoesNotContain("ACME PHARMA", answer)
    End Sub

    ''' <summary>
    ''' The id request value comes back as the third SelectSupplier argument.
    ''' </summary>
    <Fact>
    Public Sub INAU_GetSupplier()
        Dim answer As String = New Page().Ask("INAU_GetSupplier", "Word", "glo", "id", "s1")
        Assert.Contains("SelectSupplier('GLOBAL MEDS','SU2','s1');"">" & Mark & "GLO</span>BAL MEDS", answer)
        Assert.DoesNotContain("ACME", answer)
    End Sub

    <Fact>
    Public Sub INAU_GetAuthority()
        Dim answer As String = New Page().Ask("INAU_GetAuthority", "Word", "chief", "id", "a1")
        Assert.Contains("SelectAuthority('CHIEF PHARMACIST','DA1','a1');"">" & Mark & "CHIEF</span> PHARMACIST", answer)
        Assert.DoesNotContain("DIRECTOR", answer)
    End Sub

    ''' <summary>
    ''' sIndex is echoed last, and the bracket in (cgst matches the stored name.
    ''' </summary>
    <Fact>
    Public Sub PO_GetTax()
        Dim answer As String = New Page().Ask("PO_GetTax", "Word", "5 per", "sIndex", "3")
        Assert.Contains("SelectTax('GST 5 PERCENT','TX2','Y','5.00','5.00','5.00','3' );"">GST " & Mark & "5 PER</span>CENT", answer)
        Assert.DoesNotContain("GST 12", answer)
        Assert.Contains("SelectTax('GST 18% (CGST+SGST)','TX3',", New Page().Ask("PO_GetTax", "Word", "(cgst", "sIndex", "3"))
    End Sub

    <Fact>
    Public Sub PO_Manufacturer()
        Dim answer As String = New Page().Ask("PO_Manufacturer", "Word", "cipla")
        Assert.Contains("SelectManufacturer('CIPLA LTD','MF1' );"">" & Mark & "CIPLA</span> LTD", answer)
        Assert.DoesNotContain("SUN PHARMA", answer)
    End Sub

    <Fact>
    Public Sub PO_Delivery()
        Dim answer As String = New Page().Ask("PO_Delivery", "Word", "door")
        Assert.Contains("SelectDelivery('DOOR DELIVERY');"">" & Mark & "DOOR</span> DELIVERY", answer)
        Assert.DoesNotContain("COURIER", answer)
    End Sub

    <Fact>
    Public Sub PO_TermsAndTheNoDataFoundItem()
        Dim answer As String = New Page().Ask("PO_Terms", "Word", "adv")
        Assert.Contains("InsertForm('ADVANCE TERMS','2');"">" & Mark & "adv</span>ANCE TERMS", answer)
        Assert.DoesNotContain("STANDARD", answer)
        Assert.Contains("<li><a>" & Mark & "No Data Found</span></a></li>", New Page().Ask("PO_Terms", "Word", "zzz"))
        Assert.Contains("InsertForm('SUPPLIER\u0027S TERMS','3');"">" & Mark & "supp</span>LIER&#39;S TERMS", New Page().Ask("PO_Terms", "Word", "supp"))
    End Sub

    ''' <summary>
    ''' As with terms, the mark shows the typed credit. Buyer's Credit matches mid-description and
    ''' its apostrophe is escaped.
    ''' </summary>
    <Fact>
    Public Sub PO_GetPayment()
        Dim answer As String = New Page().Ask("PO_GetPayment", "Word", "credit")
        Assert.Contains("InsertPoPayment('Credit 30 Days','PM2');"">" & Mark & "credit</span> 30 Days", answer)
        Assert.DoesNotContain("Cash", answer)
        Assert.Contains("InsertPoPayment('Buyer\u0027s Credit','PM3');", answer)
    End Sub

    ''' <summary>
    ''' Every filter word must occur: surg items marks both words of Surgical Items, while surg
    ''' tablets matches nothing and yields an entirely empty answer, not a message.
    ''' </summary>
    <Fact>
    Public Sub PS_SalesCategoryMatchesEveryWordOfTheFilter()
        Dim answer As String = New Page().Ask("PS_SalesCategory", "Filter", "surg items", "senderName", "txtCat")
        Assert.Contains("InsertCategories('MC2','SURGICAL ITEMS','txtCat');"">" & Mark & "SURG</span>ICAL " & Mark & "ITEMS</span>", answer)
        Assert.Equal("", New Page().Ask("PS_SalesCategory", "Filter", "surg tablets", "senderName", "txtCat"))
        Assert.Contains("InsertCategories('MC4','CHILDREN\u0027S SYRUPS','txtCat');"">" & Mark & "CHILDREN</span>&#39;S SYRUPS", New Page().Ask("PS_SalesCategory", "Filter", "children", "senderName", "txtCat"))
    End Sub

    <Fact>
    Public Sub PS_DamageCategory()
        Dim answer As String = New Page().Ask("PS_DamageCategory", "Word", "tab")
        Assert.Contains("SelectCategory('TABLETS','MC1');"">" & Mark & "TAB</span>LETS", answer)
        Assert.DoesNotContain("INJECTIONS", answer)
    End Sub

    ''' <summary>
    ''' Descriptions here come back in mixed case, and the mark keeps the stored Inj.
    ''' </summary>
    <Fact>
    Public Sub PS_MedCategory()
        Dim answer As String = New Page().Ask("PS_MedCategory", "Word", "inj")
        Assert.Contains("InsertCategory('Injections','MC3');"">" & Mark & "Inj</span>ections", answer)
        Assert.DoesNotContain("Tablets", answer)
        Assert.Contains("InsertCategory('Children\u0027s Syrups','MC4');", New Page().Ask("PS_MedCategory", "Word", "child"))
    End Sub

    <Fact>
    Public Sub PS_MedGroup()
        Dim answer As String = New Page().Ask("PS_MedGroup", "Word", "anti")
        Assert.Contains("InsertGroup('Antibiotics','MG2');"">" & Mark & "Anti</span>biotics", answer)
        Assert.DoesNotContain("Analgesics", answer)
        Assert.Contains("InsertGroup('Parkinson\u0027s Drugs','MG3');", New Page().Ask("PS_MedGroup", "Word", "park"))
    End Sub

    ''' <summary>
    ''' The mark shows the typed shelf over the stored Shelf B2, and Children's Shelf matches too.
    ''' </summary>
    <Fact>
    Public Sub PS_MedRackname()
        Dim answer As String = New Page().Ask("PS_MedRackname", "Word", "shelf")
        Assert.Contains("InsertRack('Shelf B2','RK2');"">" & Mark & "shelf</span> B2", answer)
        Assert.DoesNotContain("Rack A1", answer)
        Assert.Contains("InsertRack('Children\u0027s Shelf','RK3');", answer)
    End Sub

    ''' <summary>
    ''' Type CT1 selects the charges, the description arrives proper-cased, 2.00 is the percentage,
    ''' and id c9 comes back last.
    ''' </summary>
    <Fact>
    Public Sub LoadOtherCahrgesListsTheChargesOfTheGivenType()
        Dim answer As String = New Page().Ask("LoadOtherCahrges", "Word", "charges", "Type", "CT1", "id", "c9")
        Assert.Contains("InsertCharges('Freight Charges','CH1','FRT','2.00','CT1','ADDITION','c9');"">Freight " & Mark & "Charges</span>", answer)
        Assert.Contains("'Packing Charges','CH2'", answer)
        Assert.DoesNotContain("Cash Discount", answer)
    End Sub
End Class
