Imports System.Web
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Partial Class PharmacyStore_PharmacyStoreAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes straight to the response an HTML list of items that match a stock-adjustment search.
    ''' Word is matched as a case-insensitive substring against item code, description and alias.
    ''' When the counter's first parameter row has PSC_SUPP_ITEM = "S" and SupCode is not blank, the
    ''' list is limited to that supplier's items. On any exception the error is logged and nothing
    ''' is written, so the client receives an empty body.
    ''' </summary>
    Public Sub STK_GetItemsForStockAdjustment(ByVal Word As String, ByVal stcode As String, Optional ByVal SupCode As String = "")
        Dim PharStrBO As New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL
        Dim dtItems As DataTable
        dtItems = New DataTable
        Dim sb As New System.Text.StringBuilder
        Dim strWhere As String

        Try

            ' Each quote in Word is doubled before it goes inside the SQL literal, so O'Neil
            ' becomes '%O''NEIL%'. The three LIKE tests sit in parentheses so that a supplier
            ' clause appended with AND applies to the whole OR group, not just the last test.
            strWhere = " (UPPER(MEDDESC.IT_CODE) LIKE '%" + Word.ToUpper.Replace("'", "''") + "%'  OR UPPER(MEDDESC.ITC_DESC) like '%" + Word.ToUpper.Replace("'", "''") + "%' OR UPPER(MEDDESC.ITC_ALIAS) LIKE '%" + Word.ToUpper.Replace("'", "''") + "%')"

            Dim Phbl As New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL
            Dim dtpharpar As DataTable
            ' The parameters are looked up by the StoreCounter session value. dtpharpar is used
            ' again later, in the no-data branch, to choose the message text.
            dtpharpar = Phbl.GetGRNbasedParameters(System.Web.HttpContext.Current.Session("StoreCounter"))

            'suppitem
            If dtpharpar.Rows.Count > 0 Then
                ' Only the first parameter row is read. With any flag other than "S", or with a
                ' SupCode that is blank after trimming, every item that matches Word is kept.
                If dtpharpar.Rows(0)("PSC_SUPP_ITEM") = "S" Then
                    If Len(Trim(SupCode)) > 0 Then
                        If SupCode <> "" Then
                            ' The supplier code is trimmed, uppercased and quote-doubled. The
                            ' subquery then keeps only items that have an ITEMSUPPLIER row for
                            ' that supplier.
                            strWhere = strWhere + " and MEDDESC.IT_CODE IN (SELECT IT_CODE FROM ITEMSUPPLIER WHERE SU_CODE = '" & UCase(Trim(SupCode)).Replace("'", "''") & "') "
                        End If
                    End If
                End If


            End If

            ' strWhere is passed as a ready-made filter fragment, and the third argument is passed
            ' as an empty string.
            dtItems = PharStrBO.GetMedicineFrStkAdj(stcode, strWhere, "")


            If dtItems.Rows.Count > 0 Then

                If dtItems.Rows.Count > 0 And Not IsNothing(dtItems) Then
                    sb.AppendLine("<Ul>")
                End If

                ' Each row becomes one entry whose click calls SelectMedicine with nineteen
                ' positional arguments, from ITC_DESC through TXN_SALPER. The client function
                ' depends on this order, so adding or moving a field also means changing the
                ' JavaScript. Text columns go through JsArg, while quantity, rate and flag columns
                ' are inserted as they are. IT_CODE is URL-encoded before JsArg. The label passes
                ' "description(alias)" through HighlightWord with Word, then shows the
                ' HTML-encoded category alias and the stock on hand floated right.
                For Each drItems As DataRow In dtItems.Rows
                    sb.AppendLine("" & _
                                "<li><a style=""width:60%; float:left"" href='javascript:void(0)' onclick=""javascript:SelectMedicine('" & _
                                    JsArg(drItems("ITC_DESC")) & _
                                    "','" & JsArg(Server.UrlEncode(drItems("IT_CODE"))) & _
                                    "', '" & JsArg(drItems("ITC_ALIAS")) & _
                                    "', '" & JsArg(drItems("MCC_ALIAS")) & _
                                    "','" & JsArg(drItems("MC_CODE")) & _
                                    "','" & drItems("ITN_QOH") & _
                                    "','" & drItems("itc_purtype") & _
                                    "','" & drItems("itn_lprate") & _
                                    "','" & drItems("ITN_ORIGINALMRP") & _
                                    "','" & JsArg(drItems("UNC_ALIAS")) & _
                                    "','" & JsArg(drItems("UN_CODE")) & _
                                    "','" & JsArg(drItems("MFC_DESC")) & _
                                    "' ,'" & drItems("itc_fretype") & _
                                    "','" & drItems("MCC_STOCKABLE") & _
                                    "','" & drItems("MCC_BATCHRQD") & _
                                    "','" & JsArg(drItems("TX_CODE")) & _
                                    "','" & JsArg(drItems("TXC_DESC")) & _
                                    "','" & drItems("ITC_MRPLESS_STOCKVAL") & _
                                    "','" & drItems("TXN_SALPER") & _
                                    "' );"">" & _
                                    HighlightWord(drItems("ITC_DESC") & "(" & drItems("ITC_ALIAS").ToString & ")", Word) & _
                                            "</a><i>" & HttpUtility.HtmlEncode(drItems("MCC_ALIAS").ToString) & "</i> <i style=""padding-left:10px; float:right""> " & drItems("ITN_QOH").ToString & _
                                        "</i><div class=""Clear""></div> </li>")
                Next

                If dtItems.Rows.Count > 0 Then
                    sb.AppendLine("</Ul>")
                End If
            Else
                ' With no rows, a single red message is still wrapped in a list so the client can
                ' show it in the same dropdown.
                sb.AppendLine("<Ul>")
                ' AndAlso stops Rows(0) from being read when the parameter table is empty. The
                ' longer message about item mapping appears only when the supplier filter may be
                ' why nothing matched.
                If dtpharpar.Rows.Count > 0 AndAlso dtpharpar.Rows(0)("PSC_SUPP_ITEM") = "S" Then
                    sb.AppendLine("<li><a><span style='color:red'>No Data Found, Check whether Item mapped based on Item Listing parameter</span></a></li>")
                Else
                    sb.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                End If
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim gen As New GenFunction

            ' The method name is read by reflection and logged together with the message and the
            ' raw request URL.
            gen.AddToLogFile("Method : " & MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the dropdown list for a purchase-order item search. Unlike the stock-adjustment
    ''' search, Word is matched against description and alias only, not item code. The supplier
    ''' code, pucslno and the raw Word are handed to GetMedicine along with the filter, so any
    ''' further narrowing happens there.
    ''' </summary>
    Public Sub INPN_GetPurchaseorderMedicineDetails(ByVal Word As String, ByVal stcode As String, ByVal SuCode As String, ByVal pucslno As String)
        Dim IndentPrepBO As New Cylaza.Mediware.CAS.Domain.IndentPreparationBLL
        Dim StoreBO As New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL
        Dim dtItems As DataTable
        dtItems = New DataTable
        Dim sb As New System.Text.StringBuilder
        Dim strWhere As String

        Try

            strWhere = " (UPPER(MEDDESC.ITC_DESC) like '%" + Word.ToUpper.Replace("'", "''") + _
                        "%' OR UPPER(MEDDESC.ITC_ALIAS) like '%" + Word.ToUpper.Replace("'", "''") + "%') "

            dtItems = StoreBO.GetMedicine(stcode, strWhere, SuCode, "", pucslno, Word)

            ' Only one list wrapper is opened here. The no-data branch below writes its own
            ' complete list.
            If dtItems.Rows.Count > 0 And Not IsNothing(dtItems) Then
                sb.AppendLine("<Ul>")
            End If

            ' SelectMedicine here receives twenty-four arguments. The first fifteen follow the
            ' same order as the stock-adjustment list. After them come the CGST and SGST
            ' percentages, then tax description before tax code, then the free-quantity tax flag
            ' and the MRP, purchase, sales and cess percentages. The page that receives this list
            ' needs a SelectMedicine expecting that order. Description and alias are highlighted
            ' separately in the label.
            For Each drItems As DataRow In dtItems.Rows
                sb.AppendLine("" & _
                            "<li><a style=""width:60%; float:left"" href='javascript:void(0)' onclick=""javascript:SelectMedicine('" & _
                                JsArg(drItems("ITC_DESC")) & _
                                "','" & JsArg(Server.UrlEncode(drItems("IT_CODE"))) & _
                                "', '" & JsArg(drItems("ITC_ALIAS")) & _
                                "', '" & JsArg(drItems("MCC_ALIAS")) & _
                                "','" & JsArg(drItems("MC_CODE")) & _
                                "','" & drItems("ITN_QOH") & _
                                "','" & drItems("itc_purtype") & _
                                "','" & drItems("itn_lprate") & _
                                "','" & drItems("ITN_ORIGINALMRP") & _
                                "','" & JsArg(drItems("UNC_ALIAS")) & _
                                "','" & JsArg(drItems("UN_CODE")) & _
                                "','" & JsArg(drItems("MFC_DESC")) & _
                                "' ,'" & drItems("itc_fretype") & _
                                "','" & drItems("MCC_STOCKABLE") & _
                                "','" & drItems("MCC_BATCHRQD") & _
                                "','" & drItems("ITN_CGSTPER") & _
                               "','" & drItems("ITN_SGSTPER") & _
                                               "','" & JsArg(drItems("TXC_DESC")) & _
                                                                               "','" & JsArg(drItems("TX_CODE")) & _
                               "','" & drItems("TXC_FREEQTYTAX") & _
                               "','" & drItems("TXN_MRPPER") & _
                                "','" & drItems("TXN_PURPER") & _
                                "', '" & drItems("TXN_SALPER") & _
                                "', '" & drItems("MCN_CESSPER") & _
                                "');"">" & _
                                HighlightWord(drItems("ITC_DESC").ToString, Word) & _
                                " &nbsp;  (" & HighlightWord(drItems("ITC_ALIAS").ToString, Word) & _
                        ") </a><i>" & HttpUtility.HtmlEncode(drItems("MCC_ALIAS").ToString) & "</i> <i style=""padding-left:10px; float:right""> " & drItems("ITN_QOH").ToString & _
                    "</i><div class=""Clear""></div> </li>")

            Next

            ' The list is closed only when rows were written. Otherwise a self-contained list
            ' holding the red "No data found" item is sent instead.
            If dtItems.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><span style='color:red'>No data found</span></li>")
                sb.AppendLine("</Ul>")

            End If

            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim gen As New GenFunction

            gen.AddToLogFile("Method : " & MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a list of tax codes matching Word. Clicking one calls SelectTax with description,
    ''' code, free-quantity tax flag, the MRP, purchase and sales percentages, and the sIndex
    ''' request value.
    ''' </summary>
    Private Sub PO_GetTax(ByVal Word As String)
        Dim PharmBO As New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL
        Dim dtItems As DataTable
        dtItems = New DataTable
        Dim sb As New System.Text.StringBuilder
        Dim sIndex As String = ""
        Try

            ' sIndex stays empty when the request does not carry it.
            If Len(Request("sIndex")) > 0 Then
                sIndex = Request("sIndex")
            End If
            dtItems = PharmBO.GetTax(Word)
            If dtItems.Rows.Count > 0 And Not IsNothing(dtItems) Then
                sb.AppendLine("<Ul>")
            End If

            For Each drItems As DataRow In dtItems.Rows
                sb.AppendLine("" & _
                            "<li><a style=""width:60%; float:left"" href='javascript:void(0)' onclick=""javascript:SelectTax('" & _
                                JsArg(drItems("TXC_DESC")) & _
                                "','" & JsArg(drItems("TX_CODE")) & _
                                "','" & drItems("TXC_FREEQTYTAX") & _
                                "','" & drItems("txn_mrpper") & _
                              "','" & drItems("txn_purper") & _
                                 "','" & drItems("TXN_SALPER") & _
                                 "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(sIndex)) & _
                                "' );"">" & _
                                HighlightWord(drItems("TXC_DESC").ToString, Word) & _
                        "</a><div class=""Clear""></div> </li>")
            Next

            ' Unlike the item searches, no placeholder is written when nothing matches, so the
            ' response body is empty.
            If dtItems.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim gen As New GenFunction
            ' The error list is appended to the same builder. Any entries already built before the
            ' exception are therefore written ahead of "Error", and only then is the exception
            ' logged.
            sb.AppendLine("<Ul >Error ")
            sb.AppendLine("</Ul>")
            Response.Write(sb.ToString)
            gen.AddToLogFile("Method : " & MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
