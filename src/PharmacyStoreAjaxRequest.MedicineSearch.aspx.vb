Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports Cylaza.Mediware.CAS.Domain

Partial Class PharmacyStore_PharmacyStoreAjaxRequest
    Inherits System.Web.UI.Page
#Region "Medicine Search Screen-used in Medication/Item order and prescription screens"
    ''' <summary>
    ''' Writes one item per matching medicine in StCode, each bound to its earliest-expiring batch.
    ''' SelectSingleMedicine then receives the batch, price, tax and document fields along with the
    ''' item fields.
    ''' </summary>
    Public Sub PS_GetMedicineSingleBatchDetails(ByVal Word As String, ByVal StCode As String)
        Try
            Dim dt As New DataTable
            Dim val As String = ""
            Dim sb As New StringBuilder()
            ' The term is matched against IT_CODE as well as the description and alias, with
            ' quotes doubled so it stays inside the SQL literal.
            val = "(UPPER(MEDDESC.IT_CODE) LIKE '" & "%" + Word.ToUpper().Replace("'", "''") & "%'  OR UPPER(MEDDESC.ITC_DESC) like '" & "%" + Word.ToUpper().Replace("'", "''") & "%' OR UPPER(MEDDESC.ITC_ALIAS) LIKE '" & "%" + Word.ToUpper().Replace("'", "''") & "%')"
            dt = New PharmacyStoreBLL().GetMedicineDetailsForIssue(StCode, val, "", "")
            ' The <Ul> is written unconditionally, so an empty result, or one where no medicine
            ' has a batch, yields an empty list.
            sb.AppendLine("<Ul>")
            Dim dr As DataRow
            Dim drr As DataRow
            For Each dr In dt.Rows()
                Dim NewDt As DataTable
                ' One batch query runs per medicine row, so the work grows with the number of
                ' matches.
                NewDt = New PharmacyStoreBLL().GetBatchDetails("", dr("IT_CODE"), StCode, "")
                ' The empty filter keeps all batch rows, and the ascending ITD_EXPDATE sort puts
                ' the earliest expiry first. Of two batches expiring in March and January, the
                ' January one is chosen.
                drr = NewDt.Select("", "ITD_EXPDATE ASC").FirstOrDefault
                ' Medicines without any batch rows are left out of the list.
                If Not IsNothing(drr) Then
                    ' Fields from the medicine row dr and the batch row drr are interleaved in a
                    ' fixed order that SelectSingleMedicine depends on. Dates are passed as
                    ' dd/MM/yyyy strings, and ITN_QTY is rounded to 0 decimals. The label shows
                    ' ITN_QOH rather than the batch quantity.
                    sb.AppendLine("<li><a style=""width:60%; float:left"" href='javascript:void(0)' onclick=""javascript:SelectSingleMedicine('" & JsArg(dr("ITC_DESC")) & "','" & JsArg(Server.UrlEncode(dr("IT_CODE"))) & "', '" & JsArg(dr("ITC_ALIAS")) & "', '" & JsArg(dr("MCC_ALIAS")) & "','" & JsArg(dr("MC_CODE")) & "','" & dr("ITN_QOH") & "','" & dr("itc_purtype") & "','" & dr("itn_lprate") & "','" & dr("ITN_ORIGINALMRP") & "','" & JsArg(dr("UNC_ALIAS")) & "','" & JsArg(dr("UN_CODE")) & "','' ,'" & dr("itc_fretype") & "','" & dr("MCC_STOCKABLE") & "','" & dr("MCC_BATCHRQD") & "','" & JsArg(drr("ITC_BATCHNO")) & "','" & New GenFunction().GetDateString(drr("ITD_EXPDATE"), "dd/MM/yyyy") & "','" & drr("ITC_MRPTYPE") & "','" & drr("ITN_MRP") & "','" & drr("ITN_STRIP") & "','" & drr("ITN_PACK") & "','" & JsArg(drr("TX_CODE")) & "','" & drr("TXN_SALPER") & "','" & drr("TXN_PURPER") & "','" & JsArg(drr("ITC_DOCNO")) & "','" & New GenFunction().GetDateString(drr("ITD_DOCDT"), "dd/MM/yyyy") & "','" & drr("ITC_DOCTYPE") & "','" & JsArg(drr("ITC_SLNO")) & "','" & drr("ITN_PRATE") & "','" & drr("ITC_PURTYPE") & "','" & JsArg(drr("SU_CODE")) & "','" & FormatNumber(drr("ITN_QTY"), 0, , , TriState.False) & "','" & JsArg(drr("PDN_BARCODE")) & "','" & dr("BoxQty") & "','" & dr("ITN_PACK") & "','" & dr("ITN_STRIP") & "' );"">" & HighlightWord(dr("ITC_DESC") & "(" & dr("ITC_ALIAS").ToString() & ")", Word) & "</a><i>" & HttpUtility.HtmlEncode(dr("MCC_ALIAS").ToString()) & "</i> <i style=""padding-left:10px; float:right""> " & FormatNumber(dr("ITN_QOH"), 0, , , TriState.False) & "</i><div class=""Clear""></div> </li>")
                End If
            Next
            sb.AppendLine("</Ul>")
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim _GenFun As New GenFunction
            _GenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Alternate-medicine counterpart for itemcode. It writes a "No data found" item when the query
    ''' returns no rows and appends sid to the call.
    ''' </summary>
    Public Sub PS_GetAltMedicineSingleBatchDetails(ByVal Word As String, ByVal StCode As String, ByVal sid As String, Optional itemcode As String = "")
        Try
            Dim dt As New DataTable, dr As DataRow, drr As DataRow
            Dim sb As New StringBuilder()
            Dim _PharmacyStoreBLL As New PharmacyStoreBLL
            Dim val As String = ""
            val = "(UPPER(MEDDESC.IT_CODE) LIKE '" & "%" + Word.ToUpper().Replace("'", "''") & "%'  OR UPPER(MEDDESC.ITC_DESC) like '" & "%" + Word.ToUpper().Replace("'", "''") & "%' OR UPPER(MEDDESC.ITC_ALIAS) LIKE '" & "%" + Word.ToUpper().Replace("'", "''") & "%')"
            dt = _PharmacyStoreBLL.GetAlternateMedicineDetailsForIssue(StCode, val, "", itemcode)
            ' Only the query result is checked here. If no returned medicine has a batch, an empty
            ' <Ul></Ul> is still written.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
                For Each dr In dt.Rows()
                    Dim NewDt As DataTable
                    NewDt = New PharmacyStoreBLL().GetBatchDetails("", dr("IT_CODE"), StCode, "")
                    drr = NewDt.Select("", "ITD_EXPDATE ASC").FirstOrDefault
                    If Not IsNothing(drr) Then
                        ' The argument tail differs from PS_GetMedicineSingleBatchDetails:
                        ' QtyInBox, ITC_MANUBARCODE, RKC_DESC and sid replace BoxQty, ITN_PACK and
                        ' ITN_STRIP. ITN_QTY is passed unformatted and ITN_QOH is displayed as raw
                        ' text, so the client function receives a different argument set depending
                        ' on the caller.
                        sb.AppendLine("<li><a style=""width:60%; float:left"" href='javascript:void(0)' onclick=""javascript:SelectSingleMedicine('" & JsArg(dr("ITC_DESC")) & "','" & JsArg(Server.UrlEncode(dr("IT_CODE"))) & "', '" & JsArg(dr("ITC_ALIAS")) & "', '" & JsArg(dr("MCC_ALIAS")) & "','" & JsArg(dr("MC_CODE")) & "','" & dr("ITN_QOH") & "','" & dr("itc_purtype") & "','" & dr("itn_lprate") & "','" & dr("ITN_ORIGINALMRP") & "','" & JsArg(dr("UNC_ALIAS")) & "','" & JsArg(dr("UN_CODE")) & "','' ,'" & dr("itc_fretype") & "','" & dr("MCC_STOCKABLE") & "','" & dr("MCC_BATCHRQD") & "','" & JsArg(drr("ITC_BATCHNO")) & "','" & New GenFunction().GetDateString(drr("ITD_EXPDATE"), "dd/MM/yyyy") & "','" & drr("ITC_MRPTYPE") & "','" & drr("ITN_MRP") & "','" & drr("ITN_STRIP") & "','" & drr("ITN_PACK") & "','" & JsArg(drr("TX_CODE")) & "','" & drr("TXN_SALPER") & "','" & drr("TXN_PURPER") & "','" & JsArg(drr("ITC_DOCNO")) & "','" & New GenFunction().GetDateString(drr("ITD_DOCDT"), "dd/MM/yyyy") & "','" & drr("ITC_DOCTYPE") & "','" & JsArg(drr("ITC_SLNO")) & "','" & drr("ITN_PRATE") & "','" & drr("ITC_PURTYPE") & "','" & JsArg(drr("SU_CODE")) & "','" & drr("ITN_QTY") & "','" & JsArg(drr("PDN_BARCODE")) & "','" & drr("QtyInBox") & "','" & JsArg(dr("ITC_MANUBARCODE")) & "','" & JsArg(dr("RKC_DESC")) & "','" & JsArg(sid) & "' );"">" & HighlightWord(dr("ITC_DESC") & "(" & dr("ITC_ALIAS").ToString() & ")", Word) & "</a><i>" & HttpUtility.HtmlEncode(dr("MCC_ALIAS").ToString()) & "</i> <i style=""padding-left:10px; float:right""> " & dr("ITN_QOH").ToString() & "</i><div class=""Clear""></div> </li>")
                    End If
                Next
                sb.AppendLine("</Ul>")
            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a style='width:60%; float:left;cursor:default;' href='javascript:void(0)' >No data found</a><div class=""Clear""></div></li>")
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim _GenFun As New GenFunction
            _GenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
#End Region
#Region "Sales Category "
    ''' <summary>
    ''' Writes the sales categories for sFilter with each space-separated term highlighted. Each
    ''' item calls InsertCategories with MC_CODE, MCC_DESC and senderName.
    ''' </summary>
    Private Sub PS_SalesCategory(ByVal sFilter As String, ByVal senderName As String)
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Dim SpliteValue() As String
        Dim DisplayText As String = ""
        Dim _PharmacyStoreBLL As New PharmacyStoreBLL
        Try
            ' Uppercasing before the lookup also fixes the case of the highlighted terms, which
            ' are displayed in uppercase.
            sFilter = sFilter.ToUpper
            dt = _PharmacyStoreBLL.GetSalesCategory(sFilter)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each dr As DataRow In dt.Rows
                ' Splitting on single spaces yields empty entries for repeated spaces, and the
                ' length check below skips them.
                SpliteValue = sFilter.Split(" "c)
                DisplayText = dr("MCC_DESC").ToString()
                For i As Integer = 0 To SpliteValue.Count - 1
                    If SpliteValue(i).Length > 0 Then
                        ' Matches are first wrapped in << >> markers on the raw text, so
                        ' HtmlEncode can encode the whole description and only the encoded markers
                        ' then become span tags. "$" is doubled so the term stays literal in the
                        ' replacement. For example, "Tablets" with filter "TAB" becomes
                        ' "<<TAB>>lets", then "&lt;&lt;TAB&gt;&gt;lets", and finally a red "TAB"
                        ' followed by "lets".
                        DisplayText = Regex.Replace(DisplayText, Regex.Escape(SpliteValue(i)), "<<" + SpliteValue(i).Replace("$", "$$") + ">>", RegexOptions.IgnoreCase)
                    End If
                Next
                DisplayText = HttpUtility.HtmlEncode(DisplayText).Replace("&lt;&lt;", "<span style='color:red'>")
                DisplayText = DisplayText.Replace("&gt;&gt;", "</span>")
                sb.AppendLine("<li><a href=""javascript:InsertCategories('" + JsArg(dr("MC_CODE").ToString.Trim).Replace("%", "\u0025") + "','" + JsArg(dr("MCC_DESC").ToString.Trim).Replace("%", "\u0025") + "','" + JsArg(senderName).Replace("%", "\u0025") + "');"">" + DisplayText + "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString)
        Catch ex As Exception
            Dim _GenFun As New GenFunction
            ' Response.Write is the last step in the Try, so a logged failure leaves the response
            ' without list output.
            _GenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex)
        Finally
            ' The table is disposed in Finally on both success and failure.
            dt.Dispose()
        End Try
    End Sub
#End Region

End Class
