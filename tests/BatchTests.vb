Imports Xunit

' Batch lists: the right item's and store's batches, the earliest expiry, the document's rate.
Public Class BatchTests
    ''' <summary>
    ''' Word b for IT1 at S1 expects batches B099 and B100 with their attributes and cells. B098,
    ''' which the stock-adjustment test shows at 0.00, is absent, as is B200, and an item with no
    ''' batches there gives No Data Found.
    ''' </summary>
    <Fact>
    Public Sub PS_GetItemBatchesListsTheStoresBatchesOnHand()
        Dim answer As String = New Page().Ask("PS-GetItemBatches", "Word", "b", "ItemCode", "IT1", "StoreCode", "S1", "Sfrom", "")
        Assert.Contains("data-batchno='B099' data-expirydate='31/01/2027' data-sucode='SU2' data-qty='40.00' data-doctype='G' data-docno='GR1'", answer)
        Assert.Contains("<td>B100</td><td>30/06/2027</td><td>60.00</td><td>20.00</td><td>ACME PHARMA</td>", answer)
        Assert.DoesNotContain("B098", answer)
        Assert.DoesNotContain("B200", answer)
        Assert.Contains("No Data Found", New Page().Ask("PS-GetItemBatches", "Word", "", "ItemCode", "IT3", "StoreCode", "S1", "Sfrom", ""))
    End Sub

    ''' <summary>
    ''' B099 expires 31/01/2027, before B100's 30/06/2027, so only B099's values are sent. The (ds
    ''' query shows a bracket in the word matching CROCIN (DS) SYRUP.
    ''' </summary>
    <Fact>
    Public Sub PS_GetMedicineSingleBatchDetailsTakesTheEarliestExpiringBatch()
        Dim answer As String = New Page().Ask("PS_GetMedicineSingleBatchDetails", "Word", "para", "StCode", "S1")
        Assert.Contains("'B099','31/01/2027','P','19.00','10','5','TX1','12.00','12.00','GR1','10/02/2026','G','1','7.00','P','SU2','40','BC099','50','5','10' );", answer)
        Assert.DoesNotContain("B100", answer)
        Assert.Contains("'CROCIN (DS) SYRUP','IT5'", New Page().Ask("PS_GetMedicineSingleBatchDetails", "Word", "(ds", "StCode", "S1"))
    End Sub

    <Fact>
    Public Sub PS_GetAltMedicineSingleBatchDetails()
        Dim answer As String = New Page().Ask("PS_GetAltMedicineSingleBatchDetails", "Word", "cal", "StCode", "S1", "Txid", "t2", "itemcode", "IT1")
        Assert.Contains("SelectSingleMedicine('CALPOL 650 TAB','IT2',", answer)
        Assert.Contains("'C650','31/03/2027','S','30.00','15','2','TX2','5.00','5.00','PO2','01/03/2026','P','1','12.00','P','SU2','20.00','BC650','30','8901002','SHELF B2','t2' );", answer)
        Assert.DoesNotContain("PARACETAMOL", answer)
        Dim bracket As String = New Page().Ask("PS_GetAltMedicineSingleBatchDetails", "Word", "(ds", "StCode", "S1", "Txid", "t2", "itemcode", "IT1")
        Assert.Contains("'CR/05','31/08/2027'", bracket)
        Assert.Contains("'CHILDREN\u0027S SHELF','t2' );", bracket)
    End Sub

    ''' <summary>
    ''' Unlike PS-GetItemBatches, the zero-stock B098 is listed here. An item without batches gets
    ''' batchNo NB, isBatchRqd N and blank batch and expiry cells, and the supplier name is
    ''' HTML-encoded in its attribute.
    ''' </summary>
    <Fact>
    Public Sub PS_GetItemBatchesForStockAdjustmentListsEveryBatch()
        Dim batches As String = New Page().Ask("PS_GetItemBatchesForStockAdjustment", "Word", "", "ItemCode", "IT1", "StoreCode", "S1")
        Assert.Contains("<td>B098</td><td>30/11/2026</td><td>0.00</td>", batches)
        Assert.Contains("<td>B100</td>", batches)
        Assert.DoesNotContain("B200", batches)
        Dim nonBatch As String = New Page().Ask("PS_GetItemBatchesForStockAdjustment", "Word", "", "ItemCode", "IT4", "StoreCode", "S1")
        Assert.Contains("batchNo='NB' isBatchRqd='N'", nonBatch)
        Assert.Contains("<td> </td><td> </td><td>500.00</td><td>8.00</td><td>GLOBAL MEDS</td>", nonBatch)
        Assert.Contains("data-supplier='D&#39;SOUZA &amp; SONS' ><td>CR/05</td>", New Page().Ask("PS_GetItemBatchesForStockAdjustment", "Word", "", "ItemCode", "IT5", "StoreCode", "S1"))
    End Sub

    ''' <summary>
    ''' PS_SetMHCode is called first on the same Page. Purchase PO1 supplies rate 8.500 and SU1, and
    ''' only B100 is listed; an empty purchase number lists IT5's batch with the supplier encoded in
    ''' both attribute and cell.
    ''' </summary>
    <Fact>
    Public Sub PS_GetItemBatchesForReturnOfAPurchaseTakesItsRate()
        Dim user As New Page()
        user.Ask("PS_SetMHCode", "MH_Code", "MH1", "CounterCode", "S1", "countername", "MAIN")
        Dim answer As String = user.Ask("PS_GetItemBatchesForReturn", "Word", "", "ItemCode", "IT1", "StoreCode", "S1", "PucSlno", "PO1")
        Assert.Contains("data-rate='8.500' data-sucode='SU1' data-qty='60.00' data-doctype='P'", answer)
        Assert.Contains("data-batchno='B100'", answer)
        Assert.DoesNotContain("B099", answer)
        Dim quoted As String = user.Ask("PS_GetItemBatchesForReturn", "Word", "", "ItemCode", "IT5", "StoreCode", "S1", "PucSlno", "")
        Assert.Contains("data-supplier='D&#39;SOUZA &amp; SONS' data-batchrqd='Y' data-batchno='CR/05'", quoted)
        Assert.Contains("<td style='text-align:left;'>D&#39;SOUZA &amp; SONS</td></tr>", quoted)
    End Sub

    ''' <summary>
    ''' The 7.250 row is B099's goods receipt GR1 from SU2 with quantity 40; B100 is listed too, and
    ''' B200 is not.
    ''' </summary>
    <Fact>
    Public Sub PS_GetItemBatchesForClaimTakesTheGoodsReceiptsRate()
        Dim user As New Page()
        user.Ask("PS_SetMHCode", "MH_Code", "MH1", "CounterCode", "S1", "countername", "MAIN")
        Dim answer As String = user.Ask("PS_GetItemBatchesForClaim", "Word", "", "ItemCode", "IT1", "StoreCode", "S1")
        Assert.Contains("data-rate='7.250' data-sucode='SU2' data-qty='40.00' data-doctype='G'", answer)
        Assert.Contains("data-batchno='B100'", answer)
        Assert.DoesNotContain("B200", answer)
    End Sub

    ''' <summary>
    ''' Outlet OU1 holds B100 at 15.00, and the list leaves out B099.
    ''' </summary>
    <Fact>
    Public Sub PS_GetMedicineBatchDetailsListsTheOutletsBatches()
        Dim answer As String = New Page().Ask("PS_GetMedicineBatchDetails", "Word", "", "OuCode", "OU1", "ItemCode", "IT1")
        Assert.Contains("data-batch='B100' data-ExpDate='30/06/2027' >", answer)
        Assert.Contains("<td>B100</td><td>30/06/2027</td><td>15.00</td></tr>", answer)
        Assert.DoesNotContain("B099", answer)
    End Sub
End Class
