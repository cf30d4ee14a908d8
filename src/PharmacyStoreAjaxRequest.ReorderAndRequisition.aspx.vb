Imports System.Web.Services
Imports System.ComponentModel
Imports System.Web
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports Cylaza
Imports Cylaza.Mediware.CAS
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Domain.Common

Partial Class PharmacyStore_PharmacyStoreAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Renders the reorder-level report as an HTML table grouped by category. Min and Max act as
    ''' flags: both zero returns before any query or output. Any non-zero value is sent to the query
    ''' as True, but titles and level columns appear only for exactly 1. The table is built in full
    ''' and written once, so an exception leaves the response empty after it is logged.
    ''' </summary>
    Private Sub PS_GetReorderList(stcode As String, Min As Integer, Max As Integer)
        Dim objBLL As New PharmacyStoreBLL
        Dim dtReorderList As New DataTable
        Dim strHTML As New System.Text.StringBuilder
        Dim objGenFun As New GenFunction
        Try
            If (Min = 0 And Max = 0) Then Return
            ' IIf maps 0 to False and every other value to True.
            dtReorderList = objBLL.GetReorderList(stcode, IIf(Min = 0, False, True), IIf(Max = 0, False, True))

            strHTML.AppendLine("<div id='divStoreissue' class='LGShadow' >")
            strHTML.AppendLine("   	<div id='DivReorderList'  style='Height:100%; padding:3px;' >")
            strHTML.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable'   id='tblList' >")
            strHTML.AppendLine("    <thead>")
            strHTML.AppendLine("<tr>")
            ' One of three titles is chosen from the flag pair. A colspan of 7 covers the widest
            ' layout: Sl#, Medicine, Short Name, Mfg, Min, Max and Stock on Hand.
            If Min = 1 And Max = 1 Then
                strHTML.AppendLine("<td  colspan='7' style='text-align:center'> <b>RE-ORDER LEVEL REPORT FOR " & HttpUtility.HtmlEncode(Session("CounterName")) & "</b></td>")
            ElseIf Min = 1 And Max = 0 Then
                strHTML.AppendLine("<td  colspan='7' style='text-align:center'> <b>MINIMUM RE-ORDER LEVEL REPORT FOR " & HttpUtility.HtmlEncode(Session("CounterName")) & "</b></td>")
            ElseIf Min = 0 And Max = 1 Then
                strHTML.AppendLine("<td  colspan='7' style='text-align:center'> <b>MAXIMUM RE-ORDER LEVEL REPORT FOR " & HttpUtility.HtmlEncode(Session("CounterName")) & "</b></td>")
            End If

            strHTML.AppendLine("</tr>")
            strHTML.AppendLine("    <tr role='row' >")
            strHTML.AppendLine("    <th > Sl# </th>")
            strHTML.AppendLine("    <th > Medicine </th>")
            strHTML.AppendLine("    <th> Short Name </th>")
            strHTML.AppendLine("    <th >  Mfg.</th>")
            If Min = 1 Then
                strHTML.AppendLine(" <th style='text-align:right;'>  Min.Level </th>")
            End If
            If Max = 1 Then
                strHTML.AppendLine("<th  style='text-align:right;'> Max.Level </th>")
            End If

            strHTML.AppendLine("   <th  style='text-align:right;'> Stock on Hand</th>")
            strHTML.AppendLine("   </tr>")
            strHTML.AppendLine("     </thead>")
            strHTML.AppendLine("     <tbody >")
            Dim SlNo As Integer = 0
            ' ToTable(True, "MCC_DESC") gives one row per distinct category, in order of first
            ' appearance. Each category's items are then picked out with Select. Quotes are
            ' doubled in that filter so a category such as Children's does not break the DataTable
            ' expression.
            Dim view As DataView = New DataView(dtReorderList)
            Dim dtCat As DataTable = view.ToTable(True, "MCC_DESC")
            For Each dr As DataRow In dtCat.Rows
                Dim result() As DataRow
                result = dtReorderList.Select("MCC_DESC = '" & dr.Item("MCC_DESC").ToString().Replace("'", "''") & "'")

                strHTML.AppendLine("<tr>")
                strHTML.AppendLine("<td  class='TAL' colspan='7'> Category : <b>" & HttpUtility.HtmlEncode(dr.Item("MCC_DESC")) & "</b></td>")
                strHTML.AppendLine("</tr>")
                For Each dRow As DataRow In result
                    ' SlNo is never reset between categories, so numbering runs through the whole
                    ' report. For example, two items in the first category and three in the second
                    ' are numbered 1 to 5.
                    SlNo += 1
                    strHTML.AppendLine("<tr>")
                    strHTML.AppendLine("<td>" & SlNo & "</td>")
                    strHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(dRow.Item("ITC_DESC")) & "</td>")
                    strHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(dRow.Item("ITC_ALIAS")) & "</td>")
                    strHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(dRow.Item("MFC_DESC")) & "</td>")
                    If Min = 1 Then
                        strHTML.AppendLine("<td align='right'> " & dRow.Item("ITN_REMinLVL") & "</td>")
                    End If
                    If Max = 1 Then
                        strHTML.AppendLine("<td align='right'>" & dRow.Item("ITN_REMaxLVL") & "</td>")
                    End If

                    strHTML.AppendLine("<td align='right'>" & dRow.Item("ITN_QOH") & "</td>")
                    strHTML.AppendLine("</tr>")
                Next
            Next
            ' SlNo still at zero means no item rows were written at all. The message row spans
            ' colspan 20 so it covers the table whichever columns are shown.
            If SlNo = 0 Then
                strHTML.AppendLine("<tr>")
                strHTML.AppendLine("<td colspan='20' style='text-align:center'>No Reorder Level Report !</td>")
                strHTML.AppendLine("</tr>")
            End If
            strHTML.AppendLine("  </tbody></table>")
            strHTML.AppendLine("  </div>")
            strHTML.AppendLine("  </div>")
            Response.Write(strHTML.ToString())
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " &
                "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Serves two dropdowns from one GetMedicineDetails query, chosen by Type. "CAT" lists distinct
    ''' categories, and "MED" lists items, optionally narrowed to category McCode. Any other Type
    ''' writes an empty string.
    ''' </summary>
    Sub PS_GetMedicineDetails(Word As String, stcode As String, OuCode As String, Type As String, McCode As String)
        Dim dtMedicine As New DataTable
        Dim strscript As New System.Text.StringBuilder
        Dim dtMdcat As New DataTable
        Try
            Dim objBLL As New PharmacyStoreBLL
            dtMedicine = objBLL.GetMedicineDetails(Word, stcode, OuCode)

            Dim drSearchResults() As DataRow = Nothing
            Select Case Type
                Case "CAT"
                    Dim view As DataView = New DataView(dtMedicine)
                    ' Distinct rows are taken over the pair MC_CODE, MCC_ALIAS. A code stored with
                    ' two different aliases therefore yields two entries.
                    dtMdcat = view.ToTable(True, "MC_CODE", "MCC_ALIAS")

                    strscript.AppendLine("<ul>")
                    For Each drMc As DataRow In dtMdcat.Rows
                        ' SelectCategory receives the alias first and the code second.
                        strscript.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SelectCategory('" & JsArg(drMc("MCC_ALIAS")) & "','" & JsArg(drMc("MC_CODE")) & "');"">" & HighlightWord(drMc("MCC_ALIAS").ToString, Word) & "</a></li>")
                    Next
                    strscript.AppendLine("</ul>")
                Case "MED"
                    ' A McCode that is blank or only spaces means no narrowing. Select() with no
                    ' filter returns every row.
                    If McCode.Trim.Length > 0 Then
                        drSearchResults = dtMedicine.Select("[MC_CODE]='" & McCode.Replace("'", "''") & "'")
                    Else
                        drSearchResults = dtMedicine.Select()
                    End If

                    strscript.AppendLine("<ul>")
                    For Each drMed As DataRow In drSearchResults
                        ' This SelectMedicine call passes only seven arguments: description,
                        ' URL-encoded code, category alias, category code, ITN_QTY, and the
                        ' stockable and batch-required flags. That is a shorter order than the
                        ' purchase-item lists use, so it must be paired with a client handler
                        ' expecting exactly these.
                        strscript.AppendLine("<li><a style=""width:60%; float:left"" href='javascript:void(0)' onclick=""javascript:SelectMedicine('" & JsArg(drMed("ITC_DESC")) & "','" & JsArg(Server.UrlEncode(drMed("IT_CODE"))) & "', '" & JsArg(drMed("MCC_ALIAS")) & "','" & JsArg(drMed("MC_CODE")) & "','" & drMed("ITN_QTY") & "','" & drMed("MCC_STOCKABLE") & "','" & drMed("MCC_BATCHRQD") & "' );"">" & HighlightWord(drMed("ITC_DESC").ToString & "(" & drMed("ITC_ALIAS") & ")", Word) & "</a><i>" & HttpUtility.HtmlEncode(drMed("MCC_ALIAS").ToString) & "</i> <i style=""padding-left:10px; float:right""> " & drMed("ITN_QTY").ToString & "</i><div class=""Clear""></div> </li>")
                    Next
                    strscript.AppendLine("</ul>")
            End Select

            Response.Write(strscript.ToString)
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " &
                "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#Region "---Material Requisition Code"


    ''' <summary>
    ''' Builds a batch-picker table for one item. It has one clickable row per batch, and each row
    ''' carries data-* attributes that the client's SetBatchItems receives through "this". Visible
    ''' columns are batch number, expiry and quantity.
    ''' </summary>
    Sub PS_GetMedicineBatchDetails(Word As String, OuCode As String, ItCode As String)
        Dim objGenFun As New GenFunction
        Try
            Dim dtMedBatchDetail As New DataTable
            Dim strLIst As New System.Text.StringBuilder

            dtMedBatchDetail = New PharmacyStoreBLL().GetMedicineBatchDetails(Word, OuCode, ItCode)
            ' If the business call returns Nothing, no table is built and an empty string is
            ' written.
            If Not IsNothing(dtMedBatchDetail) Then
                strLIst.AppendLine("<div  class='tablestyle' style='overflow:hidden;width:99%;'>")
                strLIst.AppendLine("<table  cellspacing='1' border='1px' style='border-top:none;width:100%;border: none;' id='TblAutocomplte'>")
                strLIst.AppendLine("<tbody>")
                strLIst.AppendLine("<tr><td><b>Batch#</b></td><td><b>Exp Date</b></td><td><b>Qty</b></tr>")
                If (dtMedBatchDetail.Rows.Count > 0) Then
                    ' cnt starts at 0 and becomes each row's tabindex, so rows are numbered 0, 1,
                    ' 2 and so on.
                    Dim cnt As Integer
                    cnt = 0
                    Dim rat As Double = 0
                    Dim expdt As String
                    For Each drs As DataRow In dtMedBatchDetail.Rows
                        ' A null purchase rate becomes 0 for data-rate, while data-prate below
                        ' receives the column value directly.
                        rat = If(IsDBNull(drs("ITN_PRATE")) = True, 0, drs("ITN_PRATE"))
                        ' Expiry is formatted as dd/MM/yyyy, or left blank when null. The same
                        ' string feeds both data-ExpDate and the visible column.
                        expdt = If(IsDBNull(drs("ITD_EXPDATE")) = False, objGenFun.GetDateString(drs("ITD_EXPDATE"), "dd/MM/yyyy"), "")
                        ' Free-text columns (supplier code, document number, serial, tax code,
                        ' barcode, batch) are HTML-encoded. Flags, quantities and rates are
                        ' written as they are. The document date uses the same format as expiry.
                        strLIst.AppendLine("<tr class='trclass'" & "tabindex='" & cnt & "'" & " onclick='SetBatchItems(this)'" & " data-rate='" & rat & "'" & " data-mccbatchrqd='" & drs("mcc_batchrqd") & "'" & " data-sucode='" & HttpUtility.HtmlEncode(drs("SU_CODE")) & "'" & " data-qty='" & drs("ITN_QTY") & "'" & " data-doctype='" & drs("ITC_DOCTYPE") & "'" & " data-docno='" & HttpUtility.HtmlEncode(drs("ITC_DOCNO")) & "'" & " data-docdate='" & If(IsDBNull(drs("ITD_DOCDT")) = True, "", New GenFunction().GetDateString(drs("ITD_DOCDT"), "dd/MM/yyyy")) & "'" & " data-itcslno='" & HttpUtility.HtmlEncode(drs("ITC_SLNO")) & "'" & " data-prate='" & drs("ITN_PRATE") & "'" & " data-purtype='" & drs("ITC_PURTYPE") & "'" & " data-mrptype='" & drs("ITC_MRPTYPE") & "'" & " data-mrp='" & drs("ITN_MRP") & "'" & " data-itnstrip='" & drs("ITN_STRIP") & "'" & " data-itnbox='" & drs("ITN_PACK") & "'" & " data-txcode='" & HttpUtility.HtmlEncode(drs("TX_CODE")) & "'" & " data-barcode='" & HttpUtility.HtmlEncode(drs("PDN_BARCODE")) & "'" & " data-salper='" & drs("TXN_SALPER") & "'" & " data-batch='" & HttpUtility.HtmlEncode(drs("ITC_BATCHNO")) & "'" & " data-ExpDate='" & expdt & "'" & " >")
                        ' Items whose category does not need batches show "No batch" instead of
                        ' the stored batch number, although data-batch still carries it.
                        If drs("mcc_batchrqd") = "N" Then
                            strLIst.AppendLine("<td>" & "No batch" & "</td>" & "<td>" & expdt & "</td>" & "<td>" & drs("ITN_QTY") & "</td></tr>")
                        Else
                            strLIst.AppendLine("<td>" & HttpUtility.HtmlEncode(drs("ITC_BATCHNO")) & "</td>" & "<td>" & expdt & "</td>" & "<td>" & drs("ITN_QTY") & "</td></tr>")
                        End If
                        cnt += 1
                    Next
                Else
                    strLIst.AppendLine("<tr id='spnError'><td colspan='5'><b> No Data Found </b></td></tr>")
                End If
                strLIst.AppendLine("</tbody></table>")
                strLIst.AppendLine("</div>")
            End If
            Response.Write(strLIst.ToString)
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " &
               "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region
End Class
