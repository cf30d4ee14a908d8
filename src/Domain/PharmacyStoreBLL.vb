Imports System.Web

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The pharmacy store's queries: settings, stores, masters, items, stock and batches. The
    ''' conditions that the page builds are ANDed in as they are; every other value is a parameter.
    ''' </summary>
    Public Class PharmacyStoreBLL

#Region "Settings and stores"

        ''' <summary>
        ''' The hospital row: HON_DECIMAL, HON_INVENTORYDECIMAL and HOC_STOCKADJVAL.
        ''' </summary>
        Public Function GetInventorySettingsForHospital() As DataTable
            Return DataAccess.GetDataTable("SELECT HO_CODE, HON_DECIMAL, HON_INVENTORYDECIMAL, HOC_STOCKADJVAL FROM HOSPITAL ORDER BY HO_CODE")
        End Function

        ''' <summary>
        ''' "Y" when stock is valued at purchase rate, so that batches without one are left out.
        ''' </summary>
        Public Function GetHOCStockAdjvalParam() As String
            Return GetInventorySettingsForHospital().Rows(0)("HOC_STOCKADJVAL").ToString()
        End Function

        ''' <summary>
        ''' The stores of hospital mhCode (all hospitals when it is empty), or the one store stCode;
        ''' with sAssignedOnly "Y", only the stores assigned to the signed-in user.
        ''' </summary>
        Public Function GetStore(ByVal mhCode As String, ByVal stCode As String, ByVal sWhere As String, ByVal sAssignedOnly As String) As DataTable
            Dim sql As String = "SELECT PSTPARAM.ST_CODE, PSTPARAM.PSC_DESC, PSTPARAM.PSC_MHCODE FROM PSTPARAM " &
                "WHERE (@p0 = '' OR PSTPARAM.PSC_MHCODE = @p0) AND (@p1 = '' OR PSTPARAM.ST_CODE = @p1)"
            If sAssignedOnly = "Y" Then
                sql &= " AND PSTPARAM.ST_CODE IN (SELECT ST_CODE FROM PSTUSER WHERE USC_CODE = @p2)"
            End If
            sql = DataAccess.AndWhere(sql, sWhere) & " ORDER BY PSTPARAM.PSC_DESC"
            Return DataAccess.GetDataTable(sql, If(mhCode, ""), If(stCode, ""), Convert.ToString(HttpContext.Current.Session("UserCode")))
        End Function

        ''' <summary>
        ''' The parameters of store stCode (PSTPARAM).
        ''' </summary>
        Public Function GetStoreParams(ByVal stCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT * FROM PSTPARAM WHERE ST_CODE = @p0", stCode)
        End Function

        ''' <summary>
        ''' The goods-receipt parameters of store stCode: PSC_SUPP_ITEM "S" lists items per supplier.
        ''' </summary>
        Public Function GetGRNbasedParameters(ByVal stCode As String) As DataTable
            Return GetStoreParams(stCode)
        End Function

        ''' <summary>
        ''' Every clinic.
        ''' </summary>
        Public Function GetClinic() As DataTable
            Return DataAccess.GetDataTable("SELECT MH_CODE, MHC_DESC FROM MEDHOSPITAL ORDER BY MHC_DESC")
        End Function

        ''' <summary>
        ''' The issues from store stCode to the outlets; sFilter begins with " AND".
        ''' </summary>
        Public Function LoadstoreDetails(ByVal stCode As String, ByVal sFilter As String) As DataTable
            Return DataAccess.GetDataTable("SELECT SISMEDMAST.SIC_SLNO, SISMEDMAST.SI_NO, TO_CHAR(SISMEDMAST.SID_DATE, 'dd/mm/yyyy') SID_DATE, OUTLET.OUC_DESC, " &
                "SISMEDMAST.SIC_ISSUEDBY, SISMEDMAST.SIC_RECVDBY, SISMEDMAST.SIN_AMOUNT FROM SISMEDMAST JOIN OUTLET ON OUTLET.OU_CODE = SISMEDMAST.OU_CODE " &
                "WHERE SISMEDMAST.ST_CODE = @p0 " & sFilter & " ORDER BY SISMEDMAST.SID_DATE, SISMEDMAST.SI_NO", stCode)
        End Function

        ''' <summary>
        ''' The stock lines of hospital mhCode that are waiting to be taken into stock.
        ''' </summary>
        Public Function GetPendingStock(ByVal mhCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT PENDINGSTOCK.PTD_DATE, PENDINGSTOCK.IT_CODE, MEDDESC.ITC_DESC, PENDINGSTOCK.ITC_BATCHNO, PENDINGSTOCK.ITD_EXPDATE, " &
                "PENDINGSTOCK.ITN_QTY, PENDINGSTOCK.ITC_MRPTYPE, PENDINGSTOCK.ITN_MRP FROM PENDINGSTOCK JOIN MEDDESC ON MEDDESC.IT_CODE = PENDINGSTOCK.IT_CODE " &
                "WHERE PENDINGSTOCK.PTC_MHCODE = @p0 ORDER BY PENDINGSTOCK.PTD_DATE, MEDDESC.ITC_DESC", mhCode)
        End Function

#End Region

#Region "Masters"

        ''' <summary>
        ''' The rows of a master whose description holds the word.
        ''' </summary>
        Private Function GetMaster(ByVal sColumns As String, ByVal sTable As String, ByVal sDescColumn As String, ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT " & sColumns & " FROM " & sTable & " WHERE UPPER(" & sDescColumn & ") LIKE '%' || UPPER(@p0) || '%' ORDER BY " & sDescColumn, If(sWord, ""))
        End Function

        Public Function GetTax(ByVal sWord As String) As DataTable
            Return GetMaster("TX_CODE, TXC_DESC, TXC_FREEQTYTAX, TXN_MRPPER, TXN_PURPER, TXN_SALPER", "TAX", "TXC_DESC", sWord)
        End Function

        Public Function GetManufacturer(ByVal sWord As String) As DataTable
            Return GetMaster("MF_CODE, MFC_DESC", "MANUFACTURER", "MFC_DESC", sWord)
        End Function

        Public Function GetDelivery(ByVal sWord As String) As DataTable
            Return GetMaster("PD_CODE, POC_DESCRIPTION", "PODELIVERY", "POC_DESCRIPTION", sWord)
        End Function

        Public Function GetPoPayment(ByVal sWord As String) As DataTable
            Return GetMaster("PM_CODE, PMC_DESC", "PAYMENTTERM", "PMC_DESC", sWord)
        End Function

        Public Function GetCategories(ByVal sWord As String) As DataTable
            Return GetMaster("MC_CODE, MCC_ALIAS, MCC_DESC", "MEDCATEGORY", "MCC_DESC", sWord)
        End Function

        Public Function GetMedicineCategory(ByVal sWord As String) As DataTable
            Return GetCategories(sWord)
        End Function

        Public Function GetMedicineGroups(ByVal sWord As String) As DataTable
            Return GetMaster("MG_CODE, MGC_DESC", "MEDGROUP", "MGC_DESC", sWord)
        End Function

        Public Function GetRacklist(ByVal sWord As String) As DataTable
            Return GetMaster("RK_CODE, RKC_DESC", "RACK", "RKC_DESC", sWord)
        End Function

        ''' <summary>
        ''' The purchase-order terms templates.
        ''' </summary>
        Public Function GetPOTemplatesNames(ByVal sWhere As String) As DataTable
            Return DataAccess.GetDataTable(DataAccess.AndWhere("SELECT PO_SLNO, POC_TEMPLATENAME FROM POTERMS WHERE 1 = 1", sWhere) & " ORDER BY POC_TEMPLATENAME")
        End Function

        ''' <summary>
        ''' The categories whose description holds every word of the filter.
        ''' </summary>
        Public Function GetSalesCategory(ByVal sFilter As String) As DataTable
            Dim words() As String = If(sFilter, "").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim sql As String = "SELECT MC_CODE, MCC_DESC FROM MEDCATEGORY WHERE 1 = 1"
            For i As Integer = 0 To words.Length - 1
                sql &= " AND UPPER(MCC_DESC) LIKE '%' || UPPER(@p" & i & ") || '%'"
            Next
            Return DataAccess.GetDataTable(sql & " ORDER BY MCC_DESC", words)
        End Function

        ''' <summary>
        ''' The charges of the given type whose description holds the word, with TYPENAME.
        ''' </summary>
        Public Function GetCharges(ByVal sWord As String, ByVal sType As String) As DataTable
            Return DataAccess.GetDataTable("SELECT CHARGES.CH_CODE, CHARGES.CHC_DESC, CHARGES.CHC_ALIAS, CHARGES.CHN_PER, CHARGES.CHC_TYPE, CHARGETYPE.CTC_DESC TYPENAME " &
                "FROM CHARGES LEFT JOIN CHARGETYPE ON CHARGETYPE.CT_CODE = CHARGES.CHC_TYPE " &
                "WHERE UPPER(CHARGES.CHC_DESC) LIKE '%' || UPPER(@p0) || '%' AND CHARGES.CHC_TYPE = @p1 ORDER BY CHARGES.CHC_DESC", If(sWord, ""), sType)
        End Function

#End Region

#Region "Items"

        ''' <summary>
        ''' The items (MEDDESC) with their masters' columns and their stock; @p0 is the store.
        ''' ITN_QOH: on hand in the store; ROLQTY: the store's re-order level; PSTITN_QOH: on hand
        ''' in all stores; store_stk: the store's batch stock; Loc_stock: the outlets' batch stock;
        ''' saleqty: the quantity sold; BoxQty: the units in a box.
        ''' </summary>
        Private Function SelectMedicine(ByVal stCode As String, ByVal sWhere As String, ByVal ParamArray values() As Object) As DataTable
            Dim sql As String = "SELECT MEDDESC.IT_CODE, MEDDESC.ITC_DESC, MEDDESC.ITC_ALIAS, MEDDESC.MC_CODE, MEDCATEGORY.MCC_DESC, MEDCATEGORY.MCC_ALIAS, " &
                "MEDCATEGORY.MCC_STOCKABLE, MEDCATEGORY.MCC_BATCHRQD, MEDCATEGORY.MCN_CESSPER, MEDDESC.UN_CODE, UNIT.UNC_DESC, UNIT.UNC_ALIAS, MANUFACTURER.MFC_DESC, " &
                "MEDDESC.TX_CODE, TAX.TXC_DESC, TAX.TXC_FREEQTYTAX, TAX.TXN_MRPPER, TAX.TXN_PURPER, TAX.TXN_SALPER, RACK.RKC_DESC, MEDDESC.ITC_PURTYPE, MEDDESC.ITC_FRETYPE, " &
                "MEDDESC.ITN_LPRATE, MEDDESC.ITN_ORIGINALMRP, MEDDESC.ITN_STRIP, MEDDESC.ITN_PACK, MEDDESC.ITN_STRIP * MEDDESC.ITN_PACK BoxQty, MEDDESC.ITN_CGSTPER, " &
                "MEDDESC.ITN_SGSTPER, MEDDESC.ITC_MRPLESS_STOCKVAL, MEDDESC.ITC_MANUBARCODE, NVL(ITEMSTOCK.ITN_QOH, 0) ITN_QOH, NVL(ITEMSTOCK.ITN_REMINLVL, 0) ROLQTY, " &
                "ITEMSTOCK.ITN_REMINLVL, ITEMSTOCK.ITN_REMAXLVL, " &
                "(SELECT NVL(SUM(S.ITN_QOH), 0) FROM ITEMSTOCK S WHERE S.IT_CODE = MEDDESC.IT_CODE) PSTITN_QOH, " &
                "(SELECT NVL(SUM(B.ITN_QTY), 0) FROM STOCKBATCH B WHERE B.IT_CODE = MEDDESC.IT_CODE AND B.ST_CODE = @p0) store_stk, " &
                "(SELECT NVL(SUM(B.ITN_QTY), 0) FROM STOCKBATCH B WHERE B.IT_CODE = MEDDESC.IT_CODE AND B.OU_CODE IS NOT NULL) Loc_stock, " &
                "(SELECT NVL(SUM(D.SAN_QTY), 0) FROM SALEDTL D WHERE D.IT_CODE = MEDDESC.IT_CODE) saleqty " &
                "FROM MEDDESC JOIN MEDCATEGORY ON MEDCATEGORY.MC_CODE = MEDDESC.MC_CODE " &
                "LEFT JOIN UNIT ON UNIT.UN_CODE = MEDDESC.UN_CODE LEFT JOIN MANUFACTURER ON MANUFACTURER.MF_CODE = MEDDESC.MF_CODE " &
                "LEFT JOIN TAX ON TAX.TX_CODE = MEDDESC.TX_CODE LEFT JOIN RACK ON RACK.RK_CODE = MEDDESC.RK_CODE " &
                "LEFT JOIN ITEMSTOCK ON ITEMSTOCK.IT_CODE = MEDDESC.IT_CODE AND ITEMSTOCK.ST_CODE = @p0 WHERE 1 = 1"
            Dim allValues As New List(Of Object) From {If(stCode, "")}
            allValues.AddRange(values)
            Return DataAccess.GetDataTable(DataAccess.AndWhere(sql, sWhere) & " ORDER BY MEDCATEGORY.MCC_DESC, MEDDESC.ITC_DESC", allValues.ToArray())
        End Function

        ''' <summary>
        ''' The items with their stock in store stCode. suCode: only the items of that supplier;
        ''' medType: only items of that type; pucSlno: only the items of that purchase.
        ''' </summary>
        Public Function GetMedicine(ByVal stCode As String, ByVal sWhere As String, ByVal suCode As String, ByVal medType As String, ByVal pucSlno As String, ByVal sWord As String) As DataTable
            Dim sql As String = "(@p1 = '' OR MEDDESC.IT_CODE IN (SELECT IT_CODE FROM ITEMSUPPLIER WHERE SU_CODE = @p1)) AND (@p2 = '' OR MEDDESC.IY_CODE = @p2) " &
                "AND (@p3 = '' OR MEDDESC.IT_CODE IN (SELECT IT_CODE FROM PURCHASEDTL WHERE PUC_SLNO = @p3))"
            Return SelectMedicine(stCode, DataAccess.AndWhere(sql, sWhere), If(suCode, ""), If(medType, ""), If(pucSlno, ""))
        End Function

        ''' <summary>
        ''' The items that store stCode keeps, for stock adjustment.
        ''' </summary>
        Public Function GetMedicineFrStkAdj(ByVal stCode As String, ByVal sWhere As String, ByVal sCondition As String) As DataTable
            Return SelectMedicine(stCode, DataAccess.AndWhere(DataAccess.AndWhere("ITEMSTOCK.IT_CODE IS NOT NULL", sWhere), sCondition))
        End Function

        ''' <summary>
        ''' The items that store stCode has on hand, to issue.
        ''' </summary>
        Public Function GetMedicineDetailsForIssue(ByVal stCode As String, ByVal sWhere As String, ByVal sCondition As String, ByVal sCallFrom As String) As DataTable
            Return SelectMedicine(stCode, DataAccess.AndWhere(DataAccess.AndWhere("ITEMSTOCK.ITN_QOH > 0", sWhere), sCondition))
        End Function

        ''' <summary>
        ''' The items on hand in store stCode that share the generic of itemCode, itemCode left out.
        ''' </summary>
        Public Function GetAlternateMedicineDetailsForIssue(ByVal stCode As String, ByVal sWhere As String, ByVal sCondition As String, ByVal itemCode As String) As DataTable
            Dim sql As String = "ITEMSTOCK.ITN_QOH > 0 AND MEDDESC.IT_CODE <> @p1 AND MEDDESC.CM_CODE = (SELECT A.CM_CODE FROM MEDDESC A WHERE A.IT_CODE = @p1)"
            Return SelectMedicine(stCode, DataAccess.AndWhere(DataAccess.AndWhere(sql, sWhere), sCondition), If(itemCode, ""))
        End Function

        ''' <summary>
        ''' The items that store stCode keeps whose description, alias or category alias holds the
        ''' word, with the store's quantity as ITN_QTY.
        ''' </summary>
        Public Function GetMedicineDetails(ByVal sWord As String, ByVal stCode As String, ByVal ouCode As String) As DataTable
            Dim dt As DataTable = SelectMedicine(stCode, "ITEMSTOCK.IT_CODE IS NOT NULL AND (UPPER(MEDDESC.ITC_DESC) LIKE '%' || UPPER(@p1) || '%' " &
                "OR UPPER(MEDDESC.ITC_ALIAS) LIKE '%' || UPPER(@p1) || '%' OR UPPER(MEDCATEGORY.MCC_ALIAS) LIKE '%' || UPPER(@p1) || '%')", If(sWord, ""))
            dt.Columns("ITN_QOH").ColumnName = "ITN_QTY"
            Return dt
        End Function

        ''' <summary>
        ''' The items of the goods-receipt search.
        ''' </summary>
        Public Function GetItemforGRNCommonSearch(ByVal stCode As String, ByVal sWhere As String) As DataTable
            Return SelectMedicine(stCode, sWhere)
        End Function

        Public Function GetItemCodeforGRNCommonSearch(ByVal stCode As String, ByVal sWhere As String) As DataTable
            Return GetItemforGRNCommonSearch(stCode, sWhere)
        End Function

        ''' <summary>
        ''' The items of store stCode below their re-order levels: with min, at or below the
        ''' minimum level; with max, below the maximum level.
        ''' </summary>
        Public Function GetReorderList(ByVal stCode As String, ByVal min As Boolean, ByVal max As Boolean) As DataTable
            Dim levels As New List(Of String)
            If min Then levels.Add("ITEMSTOCK.ITN_QOH <= ITEMSTOCK.ITN_REMINLVL")
            If max Then levels.Add("ITEMSTOCK.ITN_QOH < ITEMSTOCK.ITN_REMAXLVL")
            Return SelectMedicine(stCode, "ITEMSTOCK.IT_CODE IS NOT NULL AND (" & String.Join(" OR ", levels) & ")")
        End Function

        ''' <summary>
        ''' The master data of one item, with store stCode as its primary store.
        ''' </summary>
        Public Function GetItemMasterEnquiry(ByVal itCode As String, ByVal stCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT MEDDESC.IT_CODE ITEMCODE, MEDDESC.ITC_DESC ITEMDESC, MEDDESC.IY_CODE ITEMTYPESHORT, ITEMTYPE.IYC_DESC ITEMTYPE, " &
                "MEDDESC.MC_CODE MAJORCODESHORT, MEDCATEGORY.MCC_DESC MAJORCODE, MEDDESC.MG_CODE MINORCODESHORT, MEDGROUP.MGC_DESC MINORCODE, UNIT.UNC_DESC, " &
                "MEDDESC.ITC_NARCOTIC NARCOTICDRUG, MEDCATEGORY.MCC_BATCHRQD BATCHREQUIRED, MEDDESC.ITC_VED VED, MEDDESC.ITC_ACTIVE ACTIVESTATUS, " &
                "MEDDESC.ITN_ORIGINALMRP SELLPRICE, MEDDESC.ITN_LPRATE PURPRICE, TAX.TXN_SALPER SALESTAX, PSTPARAM.PSC_DESC PRIMARYSTORE, " &
                "MEDCATEGORY.MCC_STOCKABLE STOCKABLE, GENERIC.CMC_DESC FROM MEDDESC JOIN MEDCATEGORY ON MEDCATEGORY.MC_CODE = MEDDESC.MC_CODE " &
                "LEFT JOIN ITEMTYPE ON ITEMTYPE.IY_CODE = MEDDESC.IY_CODE LEFT JOIN MEDGROUP ON MEDGROUP.MG_CODE = MEDDESC.MG_CODE " &
                "LEFT JOIN UNIT ON UNIT.UN_CODE = MEDDESC.UN_CODE LEFT JOIN TAX ON TAX.TX_CODE = MEDDESC.TX_CODE " &
                "LEFT JOIN GENERIC ON GENERIC.CM_CODE = MEDDESC.CM_CODE LEFT JOIN PSTPARAM ON PSTPARAM.ST_CODE = @p1 " &
                "WHERE MEDDESC.IT_CODE = @p0", itCode, stCode)
        End Function

        ''' <summary>
        ''' The items on hand in store stCode, matched on the description (mode "") or the alias.
        ''' QOH: on hand in stCode; ORGQOH: on hand in the requesting store sFromStCode; SOQ: what
        ''' that store lacks of its maximum level.
        ''' </summary>
        Public Function MedStockFromStore(ByVal stCode As String, ByVal mcCode As String, ByVal sWord As String, ByVal sMode As String, ByVal reqHoCode As String, ByVal sFromStCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT MEDDESC.ITC_DESC MedDesc, MEDDESC.IT_CODE MedCode, MEDDESC.ITC_ALIAS MedAlias, MEDDESC.MC_CODE, MEDCATEGORY.MCC_DESC, " &
                "UNIT.UNC_ALIAS, MEDDESC.ITN_PACK BOX, MEDDESC.ITN_STRIP MedStrips, MEDDESC.ITC_ASSESTITEM, NVL(F.ITN_QOH, 0) ORGQOH, " &
                "GREATEST(NVL(F.ITN_REMAXLVL, 0) - NVL(F.ITN_QOH, 0), 0) SOQ, S.ITN_QOH QOH FROM ITEMSTOCK S JOIN MEDDESC ON MEDDESC.IT_CODE = S.IT_CODE " &
                "JOIN MEDCATEGORY ON MEDCATEGORY.MC_CODE = MEDDESC.MC_CODE LEFT JOIN UNIT ON UNIT.UN_CODE = MEDDESC.UN_CODE " &
                "LEFT JOIN ITEMSTOCK F ON F.IT_CODE = S.IT_CODE AND F.ST_CODE = @p3 WHERE S.ST_CODE = @p0 AND S.ITN_QOH > 0 AND (@p1 = '' OR MEDDESC.MC_CODE = @p1) " &
                "AND UPPER(CASE WHEN @p2 = '' THEN MEDDESC.ITC_DESC ELSE MEDDESC.ITC_ALIAS END) LIKE '%' || UPPER(@p4) || '%' ORDER BY 1",
                stCode, If(mcCode, ""), If(sMode, ""), If(sFromStCode, ""), If(sWord, ""))
        End Function

        ''' <summary>
        ''' The items that outlet ouCode holds and store stCode keeps, so that the outlet can return
        ''' them; matched on the description (mode "") or the alias.
        ''' </summary>
        Public Function MedStockReturnFromStore(ByVal stCode As String, ByVal ouCode As String, ByVal sMode As String, ByVal mcCode As String, ByVal sWord As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DISTINCT MEDCATEGORY.MCC_STOCKABLE, MEDDESC.ITC_DESC MedDesc, MEDDESC.IT_CODE MedCode, MEDDESC.ITC_ALIAS MedAlias, " &
                "MEDDESC.MC_CODE, MEDCATEGORY.MCC_DESC FROM STOCKBATCH JOIN MEDDESC ON MEDDESC.IT_CODE = STOCKBATCH.IT_CODE " &
                "JOIN MEDCATEGORY ON MEDCATEGORY.MC_CODE = MEDDESC.MC_CODE WHERE STOCKBATCH.OU_CODE = @p1 AND STOCKBATCH.ITN_QTY > 0 " &
                "AND MEDDESC.IT_CODE IN (SELECT IT_CODE FROM ITEMSTOCK WHERE ST_CODE = @p0) AND (@p3 = '' OR MEDDESC.MC_CODE = @p3) " &
                "AND UPPER(CASE WHEN @p2 = '' THEN MEDDESC.ITC_DESC ELSE MEDDESC.ITC_ALIAS END) LIKE '%' || UPPER(@p4) || '%' ORDER BY 2",
                stCode, ouCode, If(sMode, ""), If(mcCode, ""), If(sWord, ""))
        End Function

#End Region

#Region "Batches"

        ''' <summary>
        ''' The batches of item itCode whose number holds the word, earliest expiry first; @p2
        ''' onwards are the values of sWhere.
        ''' </summary>
        Private Function SelectBatches(ByVal itCode As String, ByVal sWord As String, ByVal sWhere As String, ByVal ParamArray values() As Object) As DataTable
            Dim sql As String = "SELECT STOCKBATCH.IT_CODE, STOCKBATCH.ITC_BATCHNO, STOCKBATCH.ITD_EXPDATE, STOCKBATCH.ITN_QTY, STOCKBATCH.ITN_MRP, STOCKBATCH.ITN_ORIGINALMRP, " &
                "STOCKBATCH.ITN_PRATE, STOCKBATCH.ITC_MRPTYPE, STOCKBATCH.ITC_PURTYPE, STOCKBATCH.ITC_DOCTYPE, STOCKBATCH.ITC_DOCNO, STOCKBATCH.ITD_DOCDT, " &
                "STOCKBATCH.ITC_SLNO, STOCKBATCH.SU_CODE, SUPPLIER.SUC_NAME, STOCKBATCH.TX_CODE, TAX.TXC_DESC, TAX.TXC_FREEQTYTAX, TAX.TXN_PURPER, TAX.TXN_SALPER, " &
                "STOCKBATCH.PDN_BARCODE, MEDDESC.ITN_STRIP, MEDDESC.ITN_PACK, MEDDESC.ITN_STRIP * MEDDESC.ITN_PACK QtyInBox, MEDCATEGORY.MCC_BATCHRQD " &
                "FROM STOCKBATCH JOIN MEDDESC ON MEDDESC.IT_CODE = STOCKBATCH.IT_CODE JOIN MEDCATEGORY ON MEDCATEGORY.MC_CODE = MEDDESC.MC_CODE " &
                "LEFT JOIN SUPPLIER ON SUPPLIER.SU_CODE = STOCKBATCH.SU_CODE LEFT JOIN TAX ON TAX.TX_CODE = STOCKBATCH.TX_CODE " &
                "WHERE STOCKBATCH.IT_CODE = @p0 AND UPPER(STOCKBATCH.ITC_BATCHNO) LIKE '%' || UPPER(@p1) || '%' AND " & sWhere &
                " ORDER BY STOCKBATCH.ITD_EXPDATE, STOCKBATCH.ITC_BATCHNO"
            Dim allValues As New List(Of Object) From {itCode, If(sWord, "")}
            allValues.AddRange(values)
            Return DataAccess.GetDataTable(sql, allValues.ToArray())
        End Function

        ''' <summary>
        ''' The batches of the item that store stCode has on hand.
        ''' </summary>
        Public Function GetBatchDetails(ByVal sWord As String, ByVal itCode As String, ByVal stCode As String, ByVal sFrom As String) As DataTable
            Return SelectBatches(itCode, sWord, "STOCKBATCH.ST_CODE = @p2 AND STOCKBATCH.ITN_QTY > 0", stCode)
        End Function

        ''' <summary>
        ''' Every batch of the item in store stCode, with or without stock, to adjust.
        ''' </summary>
        Public Function GetBatchDetailsForstockAdjustment(ByVal sWord As String, ByVal itCode As String, ByVal stCode As String) As DataTable
            Return SelectBatches(itCode, sWord, "STOCKBATCH.ST_CODE = @p2", stCode)
        End Function

        ''' <summary>
        ''' The batches of the item on hand in store stCode, to return or claim; with pucSlno,
        ''' only those that came on that purchase.
        ''' </summary>
        Public Function GetBatchDetailsForReturnAndClaim(ByVal sWord As String, ByVal itCode As String, ByVal stCode As String, ByVal pucSlno As String) As DataTable
            Return SelectBatches(itCode, sWord, "STOCKBATCH.ST_CODE = @p2 AND STOCKBATCH.ITN_QTY > 0 AND (@p3 = '' OR (STOCKBATCH.ITC_DOCTYPE = 'P' AND STOCKBATCH.ITC_DOCNO = @p3))", stCode, If(pucSlno, ""))
        End Function

        ''' <summary>
        ''' The batches of the item that outlet ouCode has on hand.
        ''' </summary>
        Public Function GetMedicineBatchDetails(ByVal sWord As String, ByVal ouCode As String, ByVal itCode As String) As DataTable
            Return SelectBatches(itCode, sWord, "STOCKBATCH.OU_CODE = @p2 AND STOCKBATCH.ITN_QTY > 0", ouCode)
        End Function

        ''' <summary>
        ''' The purchase rate of line slNo of item itCode on purchase ("P") or goods receipt ("G")
        ''' docNo; 0 when there is no such line.
        ''' </summary>
        Public Function GetItemPrate(ByVal docNo As String, ByVal docType As String, ByVal itCode As String, ByVal slNo As String) As Decimal
            Dim dt As DataTable = DataAccess.GetDataTable("SELECT ITN_PRATE FROM PURCHASEDTL WHERE @p0 = 'P' AND PUC_SLNO = @p1 AND IT_CODE = @p2 AND ITC_SLNO = @p3 " &
                "UNION ALL SELECT ITN_PRATE FROM GRNDTL WHERE @p0 = 'G' AND GRC_SLNO = @p1 AND IT_CODE = @p2 AND ITC_SLNO = @p3", docType, docNo, itCode, slNo)
            If dt.Rows.Count = 0 Then Return 0
            Return CDec(dt.Rows(0)("ITN_PRATE"))
        End Function

#End Region

    End Class

End Namespace
