Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Domain

Partial Class PharmacyStore_PharmacyStoreAjaxRequest
  Inherits System.Web.UI.Page

  'Store Outlet Search
  Public Sub ST_GetOutlet(Word As String, mhCode As String)
    ' Builds an outlet-name condition that GetOutlets ANDs, in brackets, onto its WHERE 1 = 1
    ' query. The result is written to the response as an HTML list of links. A mhCode of "0" or ""
    ' means any hospital. The rownum <= 50 cap works because every connection switches the server
    ' to Oracle mode.
    Dim objIND As New Cylaza.Mediware.CAS.Domain.IndentPreparationBLL
    Dim dtMain As New DataTable
    Dim sbHTML As New StringBuilder
    Try
      Dim SQLStr As String
      If mhCode <> "0" And mhCode <> "" Then
        ' Quotes are doubled so the typed word stays inside the SQL literal. For example, Word
        ' "o'neil" becomes UPPER(OUC_DESC) like '%O''NEIL%'. Here the hospital code is also
        ' trimmed before it is compared with OUC_MHCODE.
        SQLStr = " UPPER(OUC_DESC) like '%" & Word.ToUpper().Replace("'", "''") & "%' AND OUTLET.OUC_MHCODE = '" & mhCode.Trim().Replace("'", "''") & "'  and rownum <=50  "
      Else
        SQLStr = " UPPER(OUC_DESC) like '%" & Word.ToUpper().Replace("'", "''") & "%' and rownum <=50  "
      End If
      dtMain = objIND.GetOutlets(SQLStr)
      ' When no rows come back, a one-item list with "No Data Found" is written instead of an
      ' empty response.
      If dtMain.Rows.Count > 0 And Not IsNothing(dtMain) Then
        sbHTML.AppendLine("<Ul>")
        For Each dr As DataRow In dtMain.Rows
          ' SelectOutlet receives six values in this order: description, code, stock flag, type,
          ' transfer clinic code and clinic name. The client script must take them in the same
          ' order. The visible text is the description passed through HighlightMatch with the
          ' typed word.
          sbHTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SelectOutlet('" & JsArg(dr.Item("OUC_DESC")) & "','" & JsArg(dr.Item("OU_CODE")) & "','" & JsArg(dr.Item("OUC_STOCK").ToString().Trim()) & "','" & JsArg(dr.Item("OUC_TYPE").ToString().Trim()) & "','" & JsArg(dr.Item("OUC_TRANSFERCLINIC").ToString().Trim()) & "','" & JsArg(dr.Item("CLINIC").ToString().Trim()) & "');"">" & HighlightMatch(dr.Item("OUC_DESC").ToString(), Word) & "</a></li>")
        Next
        sbHTML.AppendLine("</Ul>")
      Else
        sbHTML.AppendLine("<Ul>")
        sbHTML.AppendLine("<li><span style='color:red'>No Data Found</span></li>")
        sbHTML.AppendLine("</Ul>")
      End If
      ' The HTML is written only after the whole list is built. If an exception is thrown, nothing
      ' reaches the response; only the log entry is made.
      Response.Write(sbHTML.ToString())
    Catch ex As Exception
      ' Appends the method name, the message and the raw request URL to App_Data/ErrorLog.txt.
      Dim objGen As New GenFunction
      objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
    End Try
  End Sub
  'Store Outlet Search For SRD Indent Req
  Public Sub ST_GetOutletSRD(Word As String, OutletCode As String)
    ' OutletCode is compared with OUTLET.OUC_MHCODE, so it selects the outlets of a hospital, not
    ' one outlet. Unlike ST_GetOutlet, this search has no row cap, no "0" case and no trimming.
    Dim objIND As New Cylaza.Mediware.CAS.Domain.IndentPreparationBLL
    Dim dtMain As New DataTable
    Dim sbHTML As New StringBuilder
    Try
      Dim SQLStr As String
      SQLStr = " UPPER(OUC_DESC) like '%" & Word.ToUpper().Replace("'", "''") & "%' AND OUTLET.OUC_MHCODE = '" & OutletCode.Replace("'", "''") & "'"
      dtMain = objIND.GetOutlets(SQLStr)
      ' The opening tag is written only when rows exist; the closing tag follows the same test
      ' further down.
      If dtMain.Rows.Count > 0 And Not IsNothing(dtMain) Then
        sbHTML.AppendLine("<Ul>")
      End If
      For Each dr As DataRow In dtMain.Rows
        ' Only description, code and stock flag are passed to SelectOutlet here, three values
        ' against the six in ST_GetOutlet.
        sbHTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SelectOutlet('" & JsArg(dr.Item("OUC_DESC")) & "','" & JsArg(dr.Item("OU_CODE")) & "','" & JsArg(dr.Item("OUC_STOCK").ToString().Trim()) & "');"">" & HighlightMatch(dr.Item("OUC_DESC").ToString(), Word) & "</a></li>")
      Next
      If dtMain.Rows.Count > 0 Then
        sbHTML.AppendLine("</Ul>")
      Else
        ' On no match this method writes a div, not a list item.
        sbHTML.AppendLine("<div><span style='color:red'>No data found</span></div>")
      End If
      Response.Write(sbHTML.ToString())
    Catch ex As Exception
      Dim objGen As New GenFunction
      objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
    End Try
  End Sub
  'Get Item Master Data for Readjustment
  Public Sub INPN_GetMedicine(stcode As String, Word As String, Optional medtype As String = "")
    ' Searches items by description in store stcode. The empty supplier and purchase arguments
    ' make the @p1 = '' and @p3 = '' branches true, so only medtype can narrow the items further.
    ' A medtype of "" drops the type filter as well.
    Dim objIND As New Cylaza.Mediware.CAS.Domain.IndentPreparationBLL
    Dim dtMain As New DataTable
    Dim sbHTML As New StringBuilder
    Try
      Dim SQLStr As String
      SQLStr = " UPPER(MEDDESC.ITC_DESC) like '%" & Word.ToUpper().Replace("'", "''") & "%'"

      dtMain = objIND.GetMedicine(stcode, SQLStr, "", medtype, "", Word)
      If dtMain.Rows.Count > 0 And Not IsNothing(dtMain) Then
        sbHTML.AppendLine("<Ul>")
      End If

      For Each dr As DataRow In dtMain.Rows

        ' The onclick carries, in order: description, URL-encoded item code, unit, the store's
        ' batch stock, the outlets' batch stock, quantity sold, last purchase rate, on-hand in all
        ' stores, and re-order level. The numeric values are written as they come from the row.
        sbHTML.AppendLine("<li><a style=""width:60%; float:left"" href='javascript:void(0)' onclick=""javascript:SelectMedicine('" & JsArg(dr.Item("ITC_DESC")) &
                          "','" & JsArg(Server.UrlEncode(dr.Item("IT_CODE"))) & "','" & JsArg(dr.Item("UNC_DESC")) & "','" & dr.Item("store_stk") &
                          "','" & dr.Item("Loc_stock") & "','" & dr.Item("saleqty") & "','" & dr.Item("ITN_LPRATE") & "','" & dr.Item("PSTITN_QOH") & "','" & dr.Item("ROLQTY") & "');"">" & HighlightMatch(dr.Item("ITC_DESC").ToString(), Word) &
                          "</a><span style=""padding-right:8px; float:left;color:gray;"">" & IIf(dr.Item("PSTITN_QOH").ToString() <> "0", "QOH:(" & dr.Item("PSTITN_QOH").ToString & ")", "") &
                          "</span><i>" & HttpUtility.HtmlEncode(dr.Item("MCC_ALIAS").ToString) & "</i> <i style=""padding-left:10px; float:right""> " & dr.Item("ITN_QOH").ToString & "</i><div class=""Clear""></div> </li>")
      Next
      If dtMain.Rows.Count > 0 Then
        sbHTML.AppendLine("</Ul>")
      End If
      Response.Write(sbHTML.ToString())
    Catch ex As Exception
      Dim objGen As New GenFunction
      objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
    End Try
  End Sub
  'Supplier Search
  Public Sub INPN_GetSupplier(Word As String, Ctrl As String, Optional itCode As String = "")
    ' Lists suppliers whose name holds the word. Ctrl is passed back to SelectSupplier unchanged,
    ' so the client knows which field the choice belongs to.
    Dim objIND As New Cylaza.Mediware.CAS.Domain.IndentPreparationBLL
    Dim dtMain As New DataTable
    Dim sbHTML As New StringBuilder
    Dim sSqlWhere As String = ""
    Dim SgstApplicable As String = ""
    Try
      sSqlWhere = " upper(SUC_NAME) like '%" & Word.ToUpper().Replace("'", "''") & "%'"
      If Len(Request("GST")) > 0 Then
        SgstApplicable = Request("GST")
      End If
      ' Len(Trim(Nothing)) is 0, so a missing itCode takes the Else branch. That branch passes "",
      ' which makes GetSupplier's @p0 = '' branch true and lists every supplier that matches the
      ' name.
      If Len(Trim(itCode)) > 0 Then
        dtMain = objIND.GetSupplier(sSqlWhere, itCode, SgstApplicable, "")
      Else
        dtMain = objIND.GetSupplier(sSqlWhere, "", SgstApplicable, "")
      End If

      If dtMain.Rows.Count > 0 And Not IsNothing(dtMain) Then
        sbHTML.AppendLine("<Ul>")
        For Each dr As DataRow In dtMain.Rows
          ' DataRow column lookup ignores case, so "suc_currency" and "cr_rate" find the
          ' upper-case columns. cr_rate is written as it stands, without JsArg.
          sbHTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SelectSupplier('" & JsArg(dr.Item("SUC_NAME")) & "','" & JsArg(dr.Item("SU_CODE")) & "','" & JsArg(Ctrl) & "','" & JsArg(dr.Item("CR_NAME")) & "','" & JsArg(dr.Item("suc_currency")) & "','" & JsArg(dr.Item("suc_delivery")) & "','" & dr.Item("cr_rate") & "','" & JsArg(dr.Item("SUC_IGST")) & "','" & JsArg(dr.Item("SUC_GSTIN")) & "');"">" & HighlightMatch(dr.Item("SUC_NAME").ToString(), Word) & "</a></li>")
        Next
        sbHTML.AppendLine("</Ul>")
      Else
        sbHTML.AppendLine("<Ul>")
        sbHTML.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
        sbHTML.AppendLine("</Ul>")
      End If
      Response.Write(sbHTML.ToString())
    Catch ex As Exception
      Dim objGen As New GenFunction
      objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
    End Try
  End Sub
  'Store Issue Search
  Private Sub StoreIssueSearch(issdate As String, isno As String, stcode As String)
    ' Renders the store's issues as an HTML table. The filter must begin with " AND" because
    ' LoadstoreDetails appends it straight after its ST_CODE = @p0 condition, without AndWhere.
    Dim objPharmacyStore As New Cylaza.Mediware.CAS.Domain.PharmacyStoreBLL
    Dim dtIssueInfo As New DataTable
    Dim sbHTML As New System.Text.StringBuilder
    Dim filterCondi As String = ""
    Dim dtIssueDate As DateTime
    Dim objGen As New GenFunction
    Dim colCount As Integer
    Try
      ' The Boolean result is not checked. If issdate is not in dd/MM/yyyy, dtIssueDate stays at
      ' DateTime's default value, so the date filter below then matches no issue. A Nothing
      ' issdate throws here, and the exception is caught and logged.
      objGen.ConvertToDate(issdate.ToString(), dtIssueDate, "dd/MM/yyyy")
      If isno <> "" Then
        filterCondi = "  AND SISMEDMAST.SI_NO LIKE '%" & isno.Replace("'", "''") & "%' "
      End If
      If issdate <> "" Then
        ' The comparison is on TO_CHAR's dd/mm/yyyy text, so the time of day stored in SID_DATE
        ' does not affect the match.
        filterCondi = filterCondi & " AND TO_CHAR (SISMEDMAST.SID_DATE, 'dd/mm/yyyy') = '" & dtIssueDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "' "
      End If
      dtIssueInfo = objPharmacyStore.LoadstoreDetails(stcode, filterCondi)
      sbHTML.AppendLine("<div id='divStoreissue' class='LGShadow' >")
      sbHTML.AppendLine("   <h1>Store Issue</h1>")
      sbHTML.AppendLine("   " & vbTab & "<div id='DivOutPatListPending' style='Height:100%' >")
      sbHTML.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable dataa'   id='tblSearchIssue' >")
      sbHTML.AppendLine("    <thead>")
      sbHTML.AppendLine("      <tr role='row' >")
      sbHTML.AppendLine("       <th  class='TAL W2 hd'> Sl# </th>")
      sbHTML.AppendLine("       <th  class='TAL hd'> Issue # </th>")
      sbHTML.AppendLine("        <th  class='TAL hd'>Date</th>")
      sbHTML.AppendLine("        <th  class='TAL hd'>  Outlet</th>")
      sbHTML.AppendLine("        <th  class='TAL hd'> Issued By</th>")
      sbHTML.AppendLine("        <th  class='TAL hd'>Received By</th>")
      sbHTML.AppendLine("        <th  class='TAR W10 hd'  style='text-align: right;'> Amount</th>")
      sbHTML.AppendLine("      </tr>")
      sbHTML.AppendLine("     </thead>")
      sbHTML.AppendLine("     <tbody >")

      ' colCount serves both as each row's serial number and as the test for an empty result.
      For Each drOrd As DataRow In dtIssueInfo.Rows
        colCount = colCount + 1
        sbHTML.AppendLine("<tr>")
        sbHTML.AppendLine("<td class='TAL W2'>" & colCount & "</td>")
        sbHTML.AppendLine("<td  class='TAL'>" & HttpUtility.HtmlEncode(drOrd.Item("SI_NO")) & "<input id='hdnsislno' type='hidden'  data-sislno='" & HttpUtility.HtmlEncode(drOrd.Item("SIC_SLNO")) & "' class ='noclass' /></td>")
        ' SID_DATE is already text, because LoadstoreDetails formats it with TO_CHAR.
        sbHTML.AppendLine("<td  class='TAL'>" & drOrd.Item("SID_DATE") & "</td>")
        sbHTML.AppendLine("<td  class='TAL'>" & HttpUtility.HtmlEncode(drOrd.Item("OUC_DESC")) & "</td>")
        sbHTML.AppendLine("<td  class='TAL'>" & HttpUtility.HtmlEncode(drOrd.Item("SIC_ISSUEDBY")) & "</td>")
        sbHTML.AppendLine("<td  class='TAL'>" & HttpUtility.HtmlEncode(drOrd.Item("SIC_RECVDBY")) & "</td>")
        sbHTML.AppendLine("<td class='TAR W10' >" & drOrd.Item("SIN_AMOUNT") & "</td>")
        sbHTML.AppendLine("</tr>")
      Next
      If colCount = 0 Then
        sbHTML.AppendLine("<tr>")
        ' colspan 20 is wider than the seven columns, so the message spans the whole row.
        sbHTML.AppendLine("<td colspan='20' style='text-align:center'>No Bills !</td>")
        sbHTML.AppendLine("</tr>")
      End If
      sbHTML.AppendLine("        </tbody></table>")
      sbHTML.AppendLine("    </div>")
      sbHTML.AppendLine("    </div>")
      Response.Write(sbHTML.ToString())
    Catch ex As Exception
      Dim objGenLog As New GenFunction
      objGenLog.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
    End Try
  End Sub
  'Supplier Search Auth Stock Adjustment
  Public Sub INAU_GetSupplier(Word As String, sid As String)
    ' Used when authorising stock adjustments. An empty itCode lists suppliers of every item, at
    ' most 50 rows, and sid is passed back to SelectSupplier.
    Dim objIND As New Cylaza.Mediware.CAS.Domain.IndentPreparationBLL
    Dim dtMain As New DataTable
    Dim sbHTML As New StringBuilder
    Try
      Dim SQLStr As String
      SQLStr = " UPPER(SUC_NAME) like '%" & Word.ToUpper().Replace("'", "''") & "%'  and rownum <=50    "
      dtMain = objIND.GetSupplier(SQLStr, "", "", "")
      ' When nothing matches, the response is empty, unlike INPN_GetSupplier's "No Data Found"
      ' item.
      If dtMain.Rows.Count > 0 And Not IsNothing(dtMain) Then
        sbHTML.AppendLine("<Ul>")
      End If
      For Each dr As DataRow In dtMain.Rows
        sbHTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SelectSupplier('" & JsArg(dr.Item("SUC_NAME")) & "','" & JsArg(dr.Item("SU_CODE")) & "','" & JsArg(sid) & "');"">" & HighlightMatch(dr.Item("SUC_NAME").ToString(), Word) & "</a></li>")
      Next
      If dtMain.Rows.Count > 0 Then
        sbHTML.AppendLine("</Ul>")
      End If
      Response.Write(sbHTML.ToString())
    Catch ex As Exception
      Dim objGen As New GenFunction
      objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
    End Try
  End Sub
  'Authority Search Auth Stock Adjustment
  Public Sub INAU_GetAuthority(Word As String, sid As String)
    ' Searches AUTHORITY by description, capped at 50 rows. GetAuthority orders the rows by
    ' DAC_DESC.
    Dim objIND As New Cylaza.Mediware.CAS.Domain.IndentPreparationBLL
    Dim dtMain As New DataTable
    Dim sbHTML As New StringBuilder
    Try
      Dim SQLStr As String
      SQLStr = " UPPER(DAC_DESC) like '%" & Word.ToUpper().Replace("'", "''") & "%'  and rownum <=50    "
      dtMain = objIND.GetAuthority(SQLStr)
      If dtMain.Rows.Count > 0 And Not IsNothing(dtMain) Then
        sbHTML.AppendLine("<Ul>")
      End If
      For Each dr As DataRow In dtMain.Rows
        sbHTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SelectAuthority('" & JsArg(dr.Item("DAC_DESC")) & "','" & JsArg(dr.Item("DA_CODE")) & "','" & JsArg(sid) & "');"">" & HighlightMatch(dr.Item("DAC_DESC").ToString(), Word) & "</a></li>")
      Next
      If dtMain.Rows.Count > 0 Then
        sbHTML.AppendLine("</Ul>")
      End If
      Response.Write(sbHTML.ToString())
    Catch ex As Exception
      Dim objGen As New GenFunction
      objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
    End Try
  End Sub

  ''' <summary>
  ''' In Visual Basic, Nothing &lt;&gt; "" is False, so a missing word takes the plain path as well.
  ''' That path returns the text HTML-encoded and nothing else.
  ''' </summary>
  Private Function HighlightMatch(text As String, word As String) As String
    If word <> "" Then Return HighlightWord(text, word)
    Return HttpUtility.HtmlEncode(text)
  End Function

End Class
