#Region "Imports"

Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
#End Region
Partial Class PharmacyStore_PharmacyStoreAjaxRequest
    Inherits System.Web.UI.Page

#Region "PharmacyStore And Dispensing"

#Region "Pharmacy Store Enquiry"

    ''' <summary>
    ''' Answers the damage screen's item look-up. It filters the store's medicines by description,
    ''' and also by category name when one is given, then writes one SelectMedicine link per row.
    ''' JavaScript passes arguments by position, so the fifteen onclick values must keep this order:
    ''' description, URL-encoded item code, alias, category alias, category code, quantity on hand,
    ''' purchase type, last purchase rate, original MRP, unit alias, unit code, manufacturer, free
    ''' type, stockable, batch required.
    ''' </summary>
    Sub PS_DamageItem(ByVal Word As String, ByVal stcode As String, ByVal catName As String)
        Dim ObjPharmacy As New IndentPreparationBLL()
        Dim search As String
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder

        Try
            ' An empty category name drops the category condition. A given name is compared with
            ' UPPER on both sides, so the tests' lower-case "surgical items" still matches the
            ' stored SURGICAL ITEMS.
            If catName <> "" Then
                ' Apostrophes are doubled so they stay inside the SQL quotes: a word of o'p
                ' becomes the pattern '%O''P%'.
                search = " UPPER(MEDDESC.ITC_DESC) like '%" & Word.ToUpper().Replace("'", "''") & "%' AND UPPER(MEDCATEGORY.MCC_DESC) = UPPER('" & catName.Replace("'", "''") & "')"
            Else
                search = "   UPPER(MEDDESC.ITC_DESC) like '%" & Word.ToUpper().Replace("'", "''") & "%'"
            End If

            ' Only the store and the filter are given here; the purchase-order code search below
            ' also fills the supplier into the third slot and the raw word into the sixth.
            dt = ObjPharmacy.GetMedicine(stcode, search, "", "", "", "")
            ' With no rows, the response is a list with id spnError holding a red No Data Found
            ' item. That list is already closed, so the closing tag below is skipped.
            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                sb.AppendLine("<Ul>")
            Else
                sb.AppendLine("<Ul id='spnError'><li style=""color:Red;""><b> No Data Found </b></li></Ul>")
            End If
            Dim dr As DataRow
            For Each dr In dt.Rows
                sb.AppendLine("<li><a style=""width:60%; float:left"" href='javascript:void(0)' onclick=""javascript:SelectMedicine('" + JsArg(dr("ITC_DESC")) & "','" & JsArg(Server.UrlEncode(dr("IT_CODE"))) & "', '" & JsArg(dr("ITC_ALIAS")) & "', '" & JsArg(dr("MCC_ALIAS")) & "','" & JsArg(dr("MC_CODE")) & "','" & dr("ITN_QOH") & "','" & dr("itc_purtype") & "','" & dr("itn_lprate") & "','" & dr("ITN_ORIGINALMRP") & "','" & JsArg(dr("UNC_ALIAS")) & "','" & JsArg(dr("UN_CODE")) & "','" & JsArg(dr("MFC_DESC")) & "' ,'" & dr("itc_fretype") & "','" & dr("MCC_STOCKABLE") & "','" & dr("MCC_BATCHRQD") & "' );"">" & HighlightWord(dr("ITC_DESC").ToString, Word) & "</a><i>" & System.Web.HttpUtility.HtmlEncode(dr("MCC_ALIAS").ToString) & "</i> <i style=""padding-left:10px; float:right""> " & dr("ITN_QOH").ToString & "</i><div class=""Clear""></div> </li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            ' The list is written only here, so an exception anywhere above leaves the response
            ' empty rather than half a list; the catch only logs the method, message and URL.
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objSTDLog As New GenFunction
            objSTDLog.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Lists the categories whose name matches the word as SelectCategory links. An empty result
    ''' still writes an empty ul with no message.
    ''' </summary>
    Sub PS_DamageCategory(ByVal Word As String)
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Dim doc_dt As New DataTable
        Try

            doc_dt = New PharmacyStoreBLL().GetCategories(Word)
            Dim view As New DataView(doc_dt)
            ' Distinct ToTable keeps one row per MC_CODE, MCC_ALIAS, MCC_DESC combination and
            ' drops all other columns, so a category repeated by GetCategories is linked once.
            dt = view.ToTable(True, "MC_CODE", "MCC_ALIAS", "MCC_DESC")

            sb.AppendLine("<ul>")
            Dim dr As DataRow
            For Each dr In dt.Rows
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SelectCategory('" + JsArg(dr("MCC_DESC")) & "','" & JsArg(dr("MC_CODE")) & "');"">" & HighlightWord(dr("MCC_DESC").ToString, Word) & "</a></li>")
            Next
            sb.AppendLine("</ul>")
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objSTDLog As New GenFunction
            objSTDLog.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#Region "Item Master"

    ''' <summary>
    ''' Common item search: the word may match the description, alias or item code. InsertMedicine
    ''' receives only the description and the URL-encoded code, and no rows give an empty response
    ''' with no message.
    ''' </summary>
    Sub PS_GetItemforCommonSearch(ByVal Word As String, ByVal stcode As String)
        Dim ObjPharmacy As New PharmacyStoreBLL()
        Dim search As String
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder

        Try
            sb.Clear()
            ' The bracket opened here closes after the item code test, so the three ORs stay one
            ' condition if anything is ANDed with the filter.
            search = " (UPPER(MEDDESC.ITC_DESC) like '%" & Word.ToUpper().Replace("'", "''") & "%'"
            search = search & "  OR   UPPER(MEDDESC.ITC_ALIAS) like '%" & Word.ToUpper().Replace("'", "''") & "%'"
            search = search & "  OR   UPPER(MEDDESC.IT_CODE) like '%" & Word.ToUpper().Replace("'", "''") & "%')"
            dt = ObjPharmacy.GetItemforGRNCommonSearch(stcode, search)
            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                sb.AppendLine("<Ul>")
            End If
            Dim dr As DataRow
            For Each dr In dt.Rows
                ' The description and alias are highlighted but the item code is not, so a match
                ' found only in the code shows no mark.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertMedicine('" & JsArg(dr("ITC_DESC")) & "','" & JsArg(Server.UrlEncode(dr("IT_CODE"))) & "');"">" & HighlightWord(dr("ITC_DESC").ToString, Word) & "&nbsp; ( " & HighlightWord(dr("ITC_ALIAS").ToString, Word) & ") </a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objSTDLog As New GenFunction
            objSTDLog.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#Region "Item Code Search"
    ''' <summary>
    ''' Same flow as the common search, but only the alias is matched and highlighted, and
    ''' InsertMedicineCode receives the alias and the URL-encoded code.
    ''' </summary>
    Sub PS_GetItemCodeforCommonSearch(ByVal Word As String, ByVal stcode As String)
        Dim ObjPharmacy As New PharmacyStoreBLL()
        Dim search As String
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Try
            sb.Clear()
            search = " UPPER(MEDDESC.ITC_ALIAS) like '%" & Word.ToUpper().Replace("'", "''") & "%'"
            dt = ObjPharmacy.GetItemCodeforGRNCommonSearch(stcode, search)
            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                sb.AppendLine("<Ul>")
            End If
            Dim dr As DataRow
            For Each dr In dt.Rows
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertMedicineCode('" & JsArg(dr("ITC_ALIAS")) & "','" & JsArg(Server.UrlEncode(dr("IT_CODE"))) & "');"">" & HighlightWord(dr("ITC_ALIAS").ToString, Word) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objSTDLog As New GenFunction
            objSTDLog.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "Common Search Master Get Clinic"

    ''' <summary>
    ''' GetClinic takes no filter, so every clinic is listed and the word only decides what
    ''' HighlightWord marks.
    ''' </summary>
    Sub GetClinic(ByVal Word As String, Optional ByVal HospCode As String = "MD")

        Dim objPhar As New PharmacyStoreBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try
            dt = objPhar.GetClinic()
            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                sb.AppendLine("<li><a style=""width:60%; float:left"" href='javascript:void(0)' onclick=""javascript:SetClinic('" + JsArg(dr("MHC_DESC")) & "','" & JsArg(dr("MH_CODE")) & "' );"">" & HighlightWord(dr("MHC_DESC").ToString, Word) & "</a><div class=""Clear""></div> </li>")
            Next

            If dt.Rows.Count > 0 Then
                sb.AppendLine("</ul>")
            End If
            Response.Write(sb.ToString)

        Catch ex As Exception
            Dim objSTDLog As New GenFunction
            objSTDLog.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#Region "Purchase Order Medicine Code"
    ''' <summary>
    ''' Purchase-order search by alias, which also hands GetMedicine the supplier code and the word
    ''' as typed. Each call carries PS_DamageItem's fifteen values followed by strip, pack, box
    ''' quantity, CGST, SGST and cess; for cal the tests expect 15, 2, 30, 2.50, 2.50 and 0.00.
    ''' </summary>
    Private Sub INPN_GetPurchaseorderMedicineDetailsCode(ByVal Word As String, ByVal stcode As String, ByVal sucode As String)
        Dim ObjPharmacy As New IndentPreparationBLL()
        Dim search As String
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder

        Try
            search = " UPPER(MEDDESC.ITC_ALIAS) like '%" & Word.ToUpper().Replace("'", "''") & "%' "

            dt = ObjPharmacy.GetMedicine(stcode, search, sucode, "", "", Word)
            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                sb.AppendLine("<Ul>")
            End If
            Dim dr As DataRow
            For Each dr In dt.Rows
                ' The link shows the highlighted alias, with the encoded description in italics
                ' and the quantity on hand floated right.
                sb.AppendLine("<li><a style=""width:15%; float:left"" href='javascript:void(0)' onclick=""javascript:SelectMedicineCode('" + JsArg(dr("ITC_DESC")) & "','" & JsArg(Server.UrlEncode(dr("IT_CODE"))) & "', '" & JsArg(dr("ITC_ALIAS")) & "', '" & JsArg(dr("MCC_ALIAS")) & "','" & JsArg(dr("MC_CODE")) & "','" & dr("ITN_QOH") & "','" & dr("itc_purtype") & "','" & dr("itn_lprate") & "','" & dr("ITN_ORIGINALMRP") & "','" & JsArg(dr("UNC_ALIAS")) & "','" & JsArg(dr("UN_CODE")) & "','" & JsArg(dr("MFC_DESC")) & "' ,'" & dr("itc_fretype") & "','" & dr("MCC_STOCKABLE") & "','" & dr("MCC_BATCHRQD") & "','" & dr("ITN_STRIP") & "','" & dr("ITN_PACK") & "','" & dr("BoxQty") & "','" & dr("ITN_CGSTPER") & "','" & dr("ITN_SGSTPER") & "','" & dr("MCN_CESSPER") & "' );"">" & HighlightWord(dr("ITC_ALIAS").ToString, Word) & "</a><i>" & System.Web.HttpUtility.HtmlEncode(dr("ITC_DESC").ToString) & "</i> <i style=""padding-left:10px; float:right""> " & dr("ITN_QOH").ToString & "</i><div class=""Clear""></div> </li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objSTDLog As New GenFunction
            objSTDLog.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

#Region "Other Charges"

    ''' <summary>
    ''' Reads the target control id and the charge type from the request, asks GetCharges for
    ''' matching charges of that type, and hands the control id back through InsertCharges.
    ''' </summary>
    Sub GetOtherCharges(Optional ByVal word As String = "")

        Dim sb As New System.Text.StringBuilder
        Dim id As String
        Dim dtFound As New DataTable
        Try

            id = Request("id")
            Dim Type As String = Request("Type")
            ' A non-empty ctrlid overrides id; when ctrlid is absent, Len returns 0 and id is
            ' kept.
            If Len(Request("ctrlid")) > 0 Then
                id = Request("ctrlid")
            End If

            dtFound = New PharmacyStoreBLL().GetCharges(word, Type)

            If dtFound.Rows.Count > 0 Then
                sb.AppendLine("<Ul style='white-space: nowrap;'>")

                For Each dr As DataRow In dtFound.Rows
                    ' The description is proper-cased everywhere. When the untrimmed description
                    ' exceeds 50 characters, the link shows 47 trimmed characters plus three dots,
                    ' so a 60-character name displays as 50 while the title keeps it whole. The id
                    ' is JavaScript-encoded and then attribute-encoded because it sits inside
                    ' onclick.
                    sb.AppendLine("<li title='" + System.Web.HttpUtility.HtmlEncode(StrConv(dr("CHC_DESC"), vbProperCase)) & "'><a href='javascript:void(0)' onclick=""javascript:InsertCharges('" + JsArg(StrConv(dr("CHC_DESC"), vbProperCase)) & "','" & JsArg(dr("CH_CODE")) & "','" & JsArg(dr("CHC_ALIAS")) & "','" & dr("CHN_PER") & "','" & JsArg(dr("CHC_TYPE")) & "','" & JsArg(dr("TYPENAME")) & "','" & System.Web.HttpUtility.HtmlAttributeEncode(System.Web.HttpUtility.JavaScriptStringEncode(id.Trim)) & "');"">" & HighlightWord(IIf(Len(dr("CHC_DESC")) > 50, Left(StrConv(Trim(dr("CHC_DESC")), vbProperCase), 47) & "...", StrConv(Trim(dr("CHC_DESC")), vbProperCase)), word) & "</a></li>")
                Next

                sb.AppendLine("</Ul>")
            Else
                ' Unlike most searches above, no rows still give a visible red No Data Found
                ' entry, which has no onclick.
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>" & "No Data Found" & "</span></a></li>")
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString)

        Catch ex As Exception
            Dim objSTDLog As New GenFunction
            objSTDLog.AddToLogFile("Method : " + System.Reflection.MethodInfo.GetCurrentMethod.Name + " , Exception: " + ex.Message + " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#End Region

End Class
