Imports Cylaza.Mediware.CAS.Domain
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.UI
Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Linq

Partial Class PharmacyStore_PharmacyStoreAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds a Regex.Replace replacement string that wraps word in a red span. word is
    ''' HTML-encoded, and each "$" is doubled so it is not read as a substitution such as $1.
    ''' </summary>
    Private Shared Function HighlightReplacement(ByVal word As String) As String
        Return "<span style='color:red'>" & HttpUtility.HtmlEncode(word).Replace("$", "$$") & "</span>"
    End Function
    ''' <summary>
    ''' Writes the medicines in store stcode whose description or alias contains Word. Each item
    ''' calls SelectMedicine with a fixed positional argument list and shows the quantity on hand at
    ''' the right.
    ''' </summary>
    Public Sub PS_GetMedicineList(ByVal Word As String, ByVal stcode As String)
        Dim dt As New DataTable
        Dim dtr As DataRow
        Dim sb As New StringBuilder
        Dim DecVal As Integer
        Dim storeDt As DataTable
        Dim gen As GenFunction
        Dim dtSetting As DataTable
        ' This runs before the Try, so a failure, or a settings table without row 0, raises to the
        ' caller.
        dtSetting = New PharmacyStoreBLL().GetInventorySettingsForHospital()
        ' HON_DECIMAL is the default number of quantity decimals. It is replaced below by the
        ' store's PSN_GRNQTYDECIMAL when the store lookup returns a row.
        DecVal = dtSetting.Rows(0)("HON_DECIMAL")
        Dim sCallFrom As String = ""
        Try
            ' sCallFrom is read from the request rather than from a parameter and stays empty when
            ' absent. It is passed on to GetMedicineDetailsForIssue.
            If Len(Request("sCallFrom")) > 0 Then
                sCallFrom = Request("sCallFrom")
            End If
            ' The term is matched against ITC_DESC or ITC_ALIAS, with quotes doubled so it stays
            ' inside the SQL literal.
            Dim Filter As String = " (UPPER(MEDDESC.ITC_DESC) like '%" & Word.ToUpper().Replace("'", "''") & "%' OR UPPER(MEDDESC.ITC_ALIAS) like '%" & Word.ToUpper().Replace("'", "''") & "%')"
            ' Store parameters come from the session's StoreCounter, not from stcode, so the
            ' number of decimals follows the session's store.
            storeDt = New PharmacyStoreBLL().GetStoreParams(Session("StoreCounter"))
            If Not IsNothing(storeDt) And storeDt.Rows.Count > 0 Then
                DecVal = storeDt.Rows(0)("PSN_GRNQTYDECIMAL")
            End If
            dt = New PharmacyStoreBLL().GetMedicineDetailsForIssue(stcode, Filter, "", sCallFrom)

            ' With no rows nothing at all is written. PS_GetAltMedicineList writes a "No data
            ' found" item instead.
            If (dt.Rows.Count > 0 And Not IsNothing(dt)) Then
                sb.AppendLine("<Ul>")
            End If
            For Each dtr In dt.Rows
                ' The argument order must match SelectMedicine's parameters, and the empty ''
                ' twelfth argument holds the later ones in place. IT_CODE is URL-encoded before
                ' JsArg. FormatNumber uses DecVal digits with no group separators, so 1234.5 with
                ' DecVal 2 gives "1234.50" in both the call and the displayed quantity.
                sb.AppendLine("<li><a style=""width:60%; float:left"" href='javascript:void(0)' onclick=""" & "javascript:SelectMedicine('" & JsArg(dtr("ITC_DESC")) & "','" & JsArg(Server.UrlEncode(dtr("IT_CODE"))) & "', '" & JsArg(dtr("ITC_ALIAS")) & "', '" & JsArg(dtr("MCC_ALIAS")) & "','" & JsArg(dtr("MC_CODE")) & "','" & FormatNumber(dtr("ITN_QOH"), DecVal, , , TriState.False) & "','" & dtr("itc_purtype") & "','" & dtr("itn_lprate") & "','" & dtr("ITN_ORIGINALMRP") & "','" & JsArg(dtr("UNC_ALIAS")) & "','" & JsArg(dtr("UN_CODE")) & "','' ,'" & dtr("itc_fretype") & "','" & dtr("MCC_STOCKABLE") & "','" & dtr("MCC_BATCHRQD") & "','" & dtr("ITN_STRIP") & "','" & dtr("ITN_PACK") & "','" & dtr("BoxQty") & "' );" & """>" & HighlightWord(dtr("ITC_DESC") & "(" & dtr("ITC_ALIAS").ToString() & ")", Word) & "</a><i>" & HttpUtility.HtmlEncode(dtr("MCC_ALIAS").ToString()) & "</i> <i style=""padding-left:10px; float:right""> " & FormatNumber(dtr("ITN_QOH"), DecVal, , , TriState.False) & "</i><div class=""Clear""></div> </li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            gen = New GenFunction()
            ' Logs with two extra empty arguments. The client receives nothing when the failure
            ' comes before Response.Write.
            gen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same list for alternates of itemcode in store stcode. Quantities are rounded to 0
    ''' decimals, and sid is appended as the last SelectMedicine argument.
    ''' </summary>
    Public Sub PS_GetAltMedicineList(ByVal Word As String, ByVal stcode As String, ByVal sid As String, Optional ByVal itemcode As String = "")
        Dim storeDBLL As New PharmacyStoreBLL()
        Dim dt As New DataTable
        Dim dtr As DataRow
        Dim sb As New StringBuilder
        Dim gen As GenFunction


        Try

            Dim Filter As String = " (UPPER(MEDDESC.ITC_DESC) like '%" & Word.ToUpper().Replace("'", "''") & "%' OR UPPER(MEDDESC.ITC_ALIAS) like '%" & Word.ToUpper().Replace("'", "''") & "%')"
            ' The itemcode restriction is applied inside GetAlternateMedicineDetailsForIssue, and
            ' an empty itemcode is passed through as is.
            dt = storeDBLL.GetAlternateMedicineDetailsForIssue(stcode, Filter, "", itemcode)

            If (dt.Rows.Count > 0 And Not IsNothing(dt)) Then
                sb.AppendLine("<Ul>")
                For Each dtr In dt.Rows
                    ' Uses the same positional order as PS_GetMedicineList plus sid, so
                    ' SelectMedicine receives 19 arguments here and 18 there. A quantity of 12.6
                    ' is passed and shown as "13".
                    sb.AppendLine("<li><a style=""width:60%; float:left"" href='javascript:void(0)' onclick=""" & "javascript:SelectMedicine('" & JsArg(dtr("ITC_DESC")) & "','" & JsArg(Server.UrlEncode(dtr("IT_CODE"))) & "', '" & JsArg(dtr("ITC_ALIAS")) & "', '" & JsArg(dtr("MCC_ALIAS")) & "','" & JsArg(dtr("MC_CODE")) & "','" & FormatNumber(dtr("ITN_QOH"), 0, , , TriState.False) & "','" & dtr("itc_purtype") & "','" & dtr("itn_lprate") & "','" & dtr("ITN_ORIGINALMRP") & "','" & JsArg(dtr("UNC_ALIAS")) & "','" & JsArg(dtr("UN_CODE")) & "','' ,'" & dtr("itc_fretype") & "','" & dtr("MCC_STOCKABLE") & "','" & dtr("MCC_BATCHRQD") & "','" & dtr("ITN_STRIP") & "','" & dtr("ITN_PACK") & "','" & dtr("BoxQty") & "','" & JsArg(sid) & "' );" & """>" & HighlightWord(dtr("ITC_DESC") & "(" & dtr("ITC_ALIAS").ToString() & ")", Word) & "</a><i>" & HttpUtility.HtmlEncode(dtr("MCC_ALIAS").ToString()) & "</i> <i style=""padding-left:10px; float:right""> " & FormatNumber(dtr("ITN_QOH"), 0, , , TriState.False) & "</i><div class=""Clear""></div> </li>")
                Next
                sb.AppendLine("</Ul>")
            Else

                ' The empty case writes a non-clickable placeholder item with the same layout as
                ' the result rows.
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a style='width:60%; float:left;cursor:default;' href='javascript:void(0)' >No data found</a><div class=""Clear""></div></li>")
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())
        Catch ex As Exception
            gen = New GenFunction()
            gen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Lists medicine groups from GetMedicineGroups, which receives word unchanged. Each item calls
    ''' InsertGroup with the proper-cased MGC_DESC and MG_CODE.
    ''' </summary>
    Sub GetMedicineGroups(Optional ByVal word As String = "")
        Dim sb As New StringBuilder
        Dim dtResult As New DataTable
        Dim dr As DataRow
        Dim gen As GenFunction
        Try
            dtResult = New PharmacyStoreBLL().GetMedicineGroups(word)
            If dtResult.Rows.Count > 0 Then
                sb.AppendLine("<Ul style='white-space: nowrap;'>")
                For Each dr In dtResult.Rows
                    ' The click receives the full description, while a label over 50 characters is
                    ' cut to 47 characters plus "..." before HighlightWord is applied.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""" & "javascript:InsertGroup('" & JsArg(StrConv(dr("MGC_DESC"), VbStrConv.ProperCase)) & "','" & JsArg(dr("MG_CODE")) & "');" & """>" & HighlightWord(IIf(Len(dr("MGC_DESC")) > 50, Left(StrConv(Trim(dr("MGC_DESC")), VbStrConv.ProperCase), 47) & "...", StrConv(Trim(dr("MGC_DESC")), VbStrConv.ProperCase)), word) & "</a></li>")
                Next
                sb.AppendLine("</Ul>")
            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            gen = New GenFunction()
            gen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Works like GetMedicineGroups for categories from GetMedicineCategory, calling InsertCategory
    ''' with MCC_DESC and MC_CODE.
    ''' </summary>
    Sub GetMedicineCategory(Optional ByVal word As String = "")
        Dim sb As New StringBuilder
        Dim dtResult As New DataTable
        Dim dr As DataRow
        Dim gen As GenFunction
        Try
            dtResult = New PharmacyStoreBLL().GetMedicineCategory(word)
            If dtResult.Rows.Count > 0 Then
                sb.AppendLine("<Ul style='white-space: nowrap;'>")
                For Each dr In dtResult.Rows
                    ' IIf evaluates both branches, so Left and StrConv run even for short names.
                    ' Only the label uses the 47-plus-ellipsis cut.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""" & "javascript:InsertCategory('" & JsArg(StrConv(dr("MCC_DESC"), VbStrConv.ProperCase)) & "','" & JsArg(dr("MC_CODE")) & "');" & """>" & HighlightWord(IIf(Len(dr("MCC_DESC")) > 50, Left(StrConv(Trim(dr("MCC_DESC")), VbStrConv.ProperCase), 47) & "...", StrConv(Trim(dr("MCC_DESC")), VbStrConv.ProperCase)), word) & "</a></li>")
                Next
                sb.AppendLine("</Ul>")
            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            gen = New GenFunction()
            gen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
    End Sub
End Class
