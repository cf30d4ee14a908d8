Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Reporting.WebForms
Imports System.Math
Imports System.Net.Mail
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Partial Public Class PharmacyStore_PharmacyStoreAjaxRequest
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set to today's date at the start of every request in Page_Load, before the session check.
    ''' </summary>
    Dim sysdate As Date
    ''' <summary>
    ''' Holds the hospital's decimal setting, loaded on every request before dispatch.
    ''' PS_PendingStock converts it to Int32 and uses it as the number of digits after the decimal
    ''' point when formatting MRP values.
    ''' </summary>
    Dim decimalCount As Decimal
    ''' <summary>
    ''' Inventory decimal setting taken from the same hospital record as decimalCount and reloaded
    ''' on each request.
    ''' </summary>
    Dim InvDecimal As Integer

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Single entry point for all AJAX calls on this page. It checks the session, loads the
    ''' hospital decimal settings, then dispatches on the ReqType query/form value. Each handler
    ''' writes its own response body, usually an HTML fragment. An unknown ReqType writes nothing.
    ''' Exceptions are logged and not rethrown, so the client receives whatever was written before
    ''' the failure, often an empty body.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        sysdate = Date.Today

        ' Len returns 0 for Nothing as well as for an empty string. A missing or blank UserCode
        ' therefore stops the request with the plain text "Session Expired." before any data
        ' access, and client script must recognise that text instead of HTML.
        If Len(Session("UserCode")) <= 0 Then
            Response.Write("Session Expired.")
            Exit Sub
        End If


        Try

            '--- Get No Of Decimal Count from HOSPITAL 
            Dim theHospitalDto As New HospitalDto
            Dim theHospitalBLL As New HospitalBLL
            Dim theCriteria As New Criteria


            ' Takes the first hospital record returned for an empty Criteria. If the list is
            ' empty, the index throws, the Catch below logs it, and no handler runs.
            theHospitalDto = theHospitalBLL.Retrieve(theCriteria)(0)

            ' These settings are read before the Select, so every handler below sees the same
            ' decimalCount and InvDecimal for this request.
            decimalCount = Convert.ToDecimal(theHospitalDto.HospitalDecimal)
            InvDecimal = Convert.ToInt32(theHospitalDto.Hon_Inventorydecimal)

            ' Keys are matched as exact strings and mix naming styles (for example
            ' "PS-GetItemBatches" with a hyphen next to "PS_GetItemBatchesForStockAdjustment"), so
            ' client scripts must send the key exactly as written here.
            Select Case Request.Item("ReqType")

                Case "SetStore"
                    SetStore(Request.Item("MHCODE"), Request.Item("AssignedOutletsOnly"))

                Case "PS_SetMHCode"
                    PS_SetMHCode(Request.Item("MH_Code"), Request.Item("CounterCode"), Request.Item("countername"))
                Case "PS_PendingStock"
                    PS_PendingStock(Request.Item("hocode"), Request.Item("Date"))

                Case "INPN_GetOutlet"
                    INPN_GetOutlet(Request.Item("Word"))
                Case "INPN_GetMedicine"
                    INPN_GetMedicine(Request.Item("stcode"), Request.Item("Word"), Request.Item("medtype"))
                Case "INPN_GetSupplier"
                    INPN_GetSupplier(Request.Item("Word"), Request.Item("Ctrl"), Request.Item("itCode"))

                Case "StoreIssueSearch"
                    StoreIssueSearch(Request.Item("issueDate"), Request.Item("isno"), Request.Item("stcode"))

                Case "INAU_GetSupplier"
                    INAU_GetSupplier(Request.Item("Word"), Request.Item("id"))
                Case "INAU_GetAuthority"
                    INAU_GetAuthority(Request.Item("Word"), Request.Item("id"))
                Case "INPN_GetPurchaseorderMedicineDetails"

                    ' Optional values default to an empty string when the request omits them, so
                    ' the handler receives "" rather than Nothing.
                    Dim SuCode As String = ""
                    If Not IsNothing(Request.Item("SuCode")) Then
                        SuCode = Request.Item("SuCode")

                    End If
                    Dim PucSlno As String = ""
                    If Not IsNothing(Request.Item("PucSlno")) Then
                        PucSlno = Request.Item("PucSlno")

                    End If

                    INPN_GetPurchaseorderMedicineDetails(Request.Item("Word"), Request.Item("stcode"), SuCode, PucSlno)
                Case "STK_GetItemsForStockAdjustment"
                    STK_GetItemsForStockAdjustment(Request.Item("Word"), Request.Item("stcode"), Request.Item("supCode"))
                Case "PO_GetTax"
                    PO_GetTax(Request.Item("Word"))
                Case "PS-GetItemBatches"
                    PS_GetItemBatches(Request.Item("Word"), Request.Item("ItemCode"), Request.Item("StoreCode"), Request.Item("Sfrom"))
                Case "PS_GetItemBatchesForStockAdjustment"
                    PS_GetItemBatchesForStockAdjustment(Request.Item("Word"), Request.Item("ItemCode"), Request.Item("StoreCode"))
                Case "PO_Manufacturer"
                    PO_Manufacturer(Request.Item("Word"))
                Case "PO_Delivery"
                    PO_Delivery(Request.Item("Word"))
                Case "ReorderList"
                    ' The store counter comes from the session value stored by PS_SetMHCode. CInt
                    ' throws if min or max is missing or not numeric, and that exception ends in
                    ' the outer Catch.
                    PS_GetReorderList(Session("StoreCounter"), CInt(Request.Item("min")), CInt(Request.Item("max")))

                Case "ST_GetOutlet"
                    ST_GetOutlet(Request.Item("Word"), Request.Item("MhCode"))
                Case "ST_GetOutletSRD"
                    ST_GetOutletSRD(Request.Item("Word"), Request.Item("OutletCode"))
                Case "PS_GetMedicineDetails"
                    PS_GetMedicineDetails(Request.Item("Word"), Request.Item("StCode"), Request.Item("OuCode"), Request.Item("Type"), Request.Item("McCode"))
                Case "PS_GetMedicineBatchDetails"
                    PS_GetMedicineBatchDetails(Request.Item("Word"), Request.Item("OuCode"), Request.Item("ItemCode"))
                Case "PS_GetMedicineSingleBatchDetails"
                    PS_GetMedicineSingleBatchDetails(Request.Item("Word"), Request.Item("StCode"))
                Case "PS_SalesCategory"
                    PS_SalesCategory(Request.Item("Filter"), Request.Item("senderName"))
                Case "PS_DamageItem"
                    PS_DamageItem(Request.Item("Word"), Request.Item("stcode"), Request.Item("catName"))
                Case "PS_DamageCategory"
                    PS_DamageCategory(Request.Item("Word"))
                Case "GetItemforCommonSearch"
                    PS_GetItemforCommonSearch(Request.Item("Word"), Request.Item("stcode"))
                Case "GetItemCodeforCommonSearch"
                    PS_GetItemCodeforCommonSearch(Request.Item("Word"), Request.Item("stcode"))

                Case "GetClinic"
                    ' The second argument is always the fixed value "MD" for this request type.
                    GetClinic(Request.Item("Word"), "MD")
                Case "INPN_GetPurchaseorderMedicineDetailsCode"

                    Dim SuCode As String = ""
                    If Not IsNothing(Request.Item("SuCode")) Then
                        SuCode = Request.Item("SuCode")

                    End If

                    ' Unlike the other purchase order lookup, only SuCode is optional here and no
                    ' PucSlno is passed.
                    INPN_GetPurchaseorderMedicineDetailsCode(Request.Item("Word"), Request.Item("stcode"), SuCode)
                Case "ST_GetStores"
                    GetStores(Request.Item("Word"), Request.Item("MhCode"), Request.Item("St_Code"))
                Case "LoadOtherCahrges"
                    GetOtherCharges(Request.Item("Word"))
                Case "PS_GetMedicineList"
                    PS_GetMedicineList(Request.Item("Word"), Request.Item("StCode"))
                Case "PS_GetAltMedicineList"
                    PS_GetAltMedicineList(Request.Item("Word"), Request.Item("StCode"), Request.Item("Txid"), Request.Item("itemcode"))
                Case "PS_GetAltMedicineSingleBatchDetails"
                    PS_GetAltMedicineSingleBatchDetails(Request.Item("Word"), Request.Item("StCode"), Request.Item("Txid"), Request.Item("itemcode"))
                Case "PS_MedGroup"
                    GetMedicineGroups(Request.Item("Word"))
                Case "PS_MedCategory"
                    GetMedicineCategory(Request.Item("Word"))
                Case "PS-GetStoreMedStockList"
                    PS_GetStoreMedStockList(Request.Item("StoreCode"), Request.Item("MgCode"), Request.Item("searchval"), Request.Item("Mode"), Request.Item("ReqHoCode"), Request.Item("FromStCode"))
                Case "PS_ItemMasterEnquiry"
                    GetItemMasterEnquiry(Request.Item("ItCode"), Request.Item("StCode"))
                Case "PS_GetItemBatchesForReturn"
                    Dim PucSlno As String = ""
                    If Not IsNothing(Request.Item("PucSlno")) Then
                        PucSlno = Request.Item("PucSlno")
                    End If
                    ' PucSlno is optional and falls back to an empty string.
                    PS_GetItemBatchesForReturn(Request.Item("Word"), Request.Item("ItemCode"), Request.Item("StoreCode"), PucSlno)
                Case "PS_GetItemBatchesForClaim"
                    ' The claim lookup reuses the return batch method and always passes an empty
                    ' PucSlno.
                    PS_GetItemBatchesForReturn(Request.Item("Word"), Request.Item("ItemCode"), Request.Item("StoreCode"), "")
                Case "PS_GetStoreRetMedStockList"
                    PS_GetStoreRetMedStockList(Request.Item("StoreCode"), Request.Item("OuCode"), Request.Item("Mode"), Request.Item("MgCode"), Request.Item("searchval"))
                Case "PS_GetCategory"
                    ' PS_GetCategory calls the same method with the same arguments as
                    ' PS_GetStoreRetMedStockList, so both keys produce identical output.
                    PS_GetStoreRetMedStockList(Request.Item("StoreCode"), Request.Item("OuCode"), Request.Item("Mode"), Request.Item("MgCode"), Request.Item("searchval"))

                Case "PO_Terms"
                    GetPOTermsTemplates(Request.Item("Word"))

                Case "ST_GetStoresList"
                    GetStoresList(Request.Item("Word"), Request.Item("MhCode"), Request.Item("St_Code"))
                Case "PS_MedRackname"
                    GetRackList(Request.Item("Word"))
                Case "PO_GetPayment"
                    GetPoPayment(Request.Item("Word"))


            End Select
        Catch ex As Exception
            ' Logs the method name, the message and the raw request URL; the caller gets no error
            ' text in the response.
            Dim iex As New GenFunction
            iex.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Builds a WHERE fragment that matches PSC_DESC as a case-insensitive substring and excludes
    ''' the store passed in St_Code. Single quotes are doubled, so the word "o'neil" becomes O''NEIL
    ''' inside the literal. Concatenating "" with St_Code turns Nothing into an empty string. The
    ''' matches are written as an HTML list whose items call SelectStore(description, code).
    ''' </summary>
    Sub GetStores(Optional ByVal word As String = "", Optional ByVal MhCode As String = "", Optional ByVal St_Code As String = "")
        Dim thePharmacyStoreBLL As New PharmacyStoreBLL
        Dim dtbl As New DataTable
        Dim sb As New StringBuilder
        Dim sqlstr As String = ""
        sqlstr = " UPPER(PSC_DESC) like '%" & word.ToUpper.Replace("'", "''") & "%' AND PSTPARAM.ST_CODE NOT IN('" + ("" & St_Code).Replace("'", "''") + "') "
        dtbl = thePharmacyStoreBLL.GetStore(MhCode, "", sqlstr, "")



        Dim drw As DataRow
        Try
            ' Both the list case and the empty case are wrapped in a Ul element, so the client can
            ' insert the result the same way either time.
            If dtbl.Rows.Count > 0 And Not IsNothing(dtbl) Then
                sb.AppendLine("<Ul>")
                For Each drw In dtbl.Rows
                    ' The description and code go through JsArg for the onclick arguments, while
                    ' the visible text goes through HighlightWord with the typed word.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SelectStore('" & JsArg(drw("PSC_DESC")) & "','" & JsArg(drw("ST_CODE")) & "');"">" & HighlightWord(drw("PSC_DESC").ToString, word) & "</a></li>")
                Next
                sb.AppendLine("</Ul>")
            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><span style='color:red'>No Data Found</span></li>")
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())

        Catch ex As Exception
            Dim iex As New GenFunction
            iex.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes option elements for a dropdown. A -1 "Select" placeholder always comes first, so the
    ''' client can tell when nothing has been chosen. There is no Try block here, so any failure is
    ''' logged by Page_Load's Catch.
    ''' </summary>
    Sub SetStore(ByVal mhcode As String, Optional ByVal AssignedOutletsOnly As String = "")
        Dim thePharmacyStoreBLL As New PharmacyStoreBLL
        Dim dtbl As New DataTable
        Dim sb As New StringBuilder


        ' AssignedOutletsOnly is passed through unchanged as the fourth GetStore argument;
        ' GetStores passes an empty string there instead.
        dtbl = thePharmacyStoreBLL.GetStore(mhcode, "", "", AssignedOutletsOnly)
        sb.AppendLine("<option value=-1>----Select------</option>")
        Dim drw As DataRow
        If dtbl.Rows.Count > 0 Then
            For Each drw In dtbl.Rows
                ' The store code is written unquoted as the option value, while the description is
                ' HTML-encoded.
                sb.AppendLine("<option value=" & drw("ST_CODE").ToString & ">" & HttpUtility.HtmlEncode(drw("PSC_DESC").ToString) & "</option>")
            Next
        End If
        Response.Write(sb)
    End Sub

    ''' <summary>
    ''' Stores the hospital code, counter code and counter name in the session for later requests.
    ''' INPN_GetOutlet reads HoCode and ReorderList reads StoreCounter, so this call must come
    ''' before those. Page_Load ignores the return value, so nothing is written to the response.
    ''' </summary>
    Private Function PS_SetMHCode(ByVal MHCode As String, ByVal CNRCode As String, ByVal countername As String) As String
        Session.Add("HoCode", MHCode)
        Session.Add("StoreCounter", CNRCode)
        Session.Add("CounterName", countername)
        Return MHCode
    End Function
    ''' <summary>
    ''' Renders a pending stock table followed by a summary panel. The optional date is parsed
    ''' day-first as dd/MM/yyyy, and an empty or unparsable value falls back to today. That date
    ''' only affects the expiry counts, not which rows are listed.
    ''' </summary>
    Sub PS_PendingStock(ByVal mhcode As String, ByVal dates As String)
        Dim thePharmacyStoreBLL As New PharmacyStoreBLL
        Dim dtbl, dtbl1 As New DataTable
        Dim sb As New StringBuilder

        Dim dateTime1 As DateTime
        Dim rowcount, countPend As Integer
        Dim objGen As New GenFunction

        countPend = 0
        If dates = "" Then
            dateTime1 = Date.Today
        Else
            If objGen.ConvertToDate(dates, dateTime1, "dd/MM/yyyy") = False Then
                dateTime1 = Date.Today
            End If

        End If

        ' One result set drives both the row listing and the three expiry counts below.
        dtbl = thePharmacyStoreBLL.GetPendingStock(mhcode)

        sb.AppendLine("<div id='DivDashBoardOP' class='LGShadow' >")
        sb.AppendLine("   <h1>Pending Stocks</h1>")
        sb.AppendLine("   	<div id='DivOutPatListPending' style='Height:100%' >")
        sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting' >")

        sb.AppendLine("    <thead>")
        sb.AppendLine("      <tr>")
        sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
        sb.AppendLine("        <th align='center'>Sl#</th>")
        sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
        sb.AppendLine("        <th style='width: 15%;'> Date</th>")
        sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
        sb.AppendLine("        <th style='width: 17%;'>Medicine</th>")
        sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
        sb.AppendLine("        <th>Batch# </th>")
        sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
        sb.AppendLine("        <th>Expiry Date</th>")
        sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
        sb.AppendLine("        <th>Qty</th>")
        sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
        sb.AppendLine("        <th> Type </th>")
        sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
        sb.AppendLine("        <th>MRP</th>")
        sb.AppendLine("      </tr>")
        sb.AppendLine("     </thead>")
        sb.AppendLine("     <tbody >")
        Dim drw As DataRow

        rowcount = 0
        For Each drw In dtbl.Rows
            ' rowcount doubles as the serial number shown in the first column and as the
            ' empty-table check after the loop.
            rowcount = rowcount + 1

            sb.AppendLine("<tr>")
            sb.AppendLine("<td style='width:5px'></td>")
            sb.AppendLine("<td>" & rowcount & "</td>")
            sb.AppendLine("<td style='width:5px'></td>")
            ' The value is converted through its string form with CDate, which uses the current
            ' culture; the output is then fixed to dd/MM/yyyy.
            sb.AppendLine("<td style='width: 15%;'>" & CDate(drw("PTD_DATE").ToString).ToString("dd/MM/yyyy") & "</td>")
            sb.AppendLine("<td style='width:5px'></td>")
            sb.AppendLine("<td style='width: 17%;'>" & HttpUtility.HtmlEncode(drw("ITC_DESC")) & " <input id='hdnitcode' type='hidden'  data-itcode='" & HttpUtility.HtmlEncode(drw("IT_CODE")) & "' class ='noclass' />   </td>")
            sb.AppendLine("<td style='width:5px'></td>")
            sb.AppendLine("<td>" & HttpUtility.HtmlEncode(drw("ITC_BATCHNO")) & " </td>")
            sb.AppendLine("<td style='width:5px'></td>")
            sb.AppendLine("<td>" & CDate(drw("ITD_EXPDATE").ToString).ToString("dd/MM/yyyy") & "</td>")
            sb.AppendLine("<td style='width:5px'></td>")
            sb.AppendLine("<td>" & drw("ITN_QTY") & "</td>")
            sb.AppendLine("<td style='width:5px'></td>")
            ' MRP type "P" is shown as Pack and "S" as Strip; any other value gives an empty cell.
            Select Case drw("ITC_MRPTYPE").ToString
                Case "P"
                    sb.AppendLine("<td> Pack </td>")
                Case "S"
                    sb.AppendLine("<td> Strip </td>")
                Case Else
                    sb.AppendLine("<td></td>")
            End Select
            sb.AppendLine("<td style='width:5px'></td>")
            ' FormatNumber uses decimalCount digits and TriState.False for digit grouping. With a
            ' setting of 2, an MRP of 1234.5 becomes "1234.50", with no thousands separator.
            sb.AppendLine("<td>" & FormatNumber(drw("ITN_MRP"), Convert.ToInt32(decimalCount), TriState.UseDefault, TriState.UseDefault, TriState.False) & "</td>")
            sb.AppendLine("</tr>")
        Next
        ' With no rows, a single cell spanning 20 columns shows the message in place of data.
        If rowcount = 0 Then
            sb.AppendLine("<tr>")
            sb.AppendLine("<td colspan='20' style='text-align:center'>No Bills !</td>")
            sb.AppendLine("</tr>")
        End If
        sb.AppendLine("        </tbody></table>")
        sb.AppendLine("    </div>")
        Dim DrCount As Integer = 0
        Dim TotalMedInventory As Integer = 0
        Dim coldate As String = ""

        dtbl1 = New DataTable

        sb.AppendLine("         <div id='DivRightSummary' class='LGShadow'  style='height: 464px;'>                  ")
        sb.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
        sb.AppendLine("      <!-- Summary Values and Notes -->                               ")


        '------------Today's Expiry Count------------

        sb.AppendLine("     <div class='SummaryMain'>                                        ")
        ' DataTable.Select compares ITD_EXPDATE with the chosen date, which is converted to text
        ' in a quoted literal. This first filter counts rows expiring exactly on that date.
        DrCount = dtbl.Select("[ITD_EXPDATE]='" & dateTime1 & "'").Count
        TotalMedInventory = TotalMedInventory + DrCount
        sb.AppendLine("     	<div class='SummaryCount'>" & DrCount & "</div>")
        sb.AppendLine("         <div class='SummaryNote'>Today's Expiry Medicine</div>          ")
        sb.AppendLine("     </div>")


        '------------Already Expired Medicine------------

        DrCount = dtbl.Select("[ITD_EXPDATE]<'" & dateTime1 & "'").Count
        ' The equal, less-than and greater-than filters split the dated rows into three disjoint
        ' groups. For example, rows expiring yesterday, today and next month, checked against
        ' today, give counts 1, 1 and 1.
        TotalMedInventory = TotalMedInventory + DrCount
        sb.AppendLine("     <div class='SummaryMain'>                                        ")
        sb.AppendLine("     	<div class='SummaryCount'>" & DrCount & "</div>")
        sb.AppendLine("         <div class='SummaryNote'>Already Expired Medicine</div>        ")
        sb.AppendLine("     </div>")

        '------------Available Medicine------------

        DrCount = dtbl.Select("[ITD_EXPDATE]>'" & dateTime1 & "'").Count
        TotalMedInventory = TotalMedInventory + DrCount
        sb.AppendLine("     <div class='SummaryMain'>                                        ")
        sb.AppendLine("     	<div class='SummaryCount'>" & DrCount & "</div>")
        sb.AppendLine("         <div class='SummaryNote'>Available Medicine</div>        ")
        sb.AppendLine("     </div>")


        '------------Total Medicine Inventory------------

        DrCount = 0
        sb.AppendLine("     <div class='SummaryMain'>                                        ")
        ' The total is the sum of the three counts rather than dtbl.Rows.Count; in the example
        ' above it is 3.
        sb.AppendLine("     	<div class='SummaryCount'>" & TotalMedInventory & "</div>")
        sb.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Medicine</b></div>  ")
        sb.AppendLine("     </div>")
        sb.AppendLine(" </div> ")

        Response.Write(sb.ToString())

    End Sub
    ''' <summary>
    ''' Autocomplete for outlets. It matches OUC_DESC as a case-insensitive substring within the
    ''' session's HoCode and limits the result with rownum &lt;= 50. If HoCode is not in the
    ''' session, ToString on Nothing throws; the exception is logged and nothing is written.
    ''' </summary>
    Sub INPN_GetOutlet(ByVal Word As String)

        Dim theIndentPreparationBLL As New IndentPreparationBLL
        Dim dtbl As New DataTable
        Dim sb As New StringBuilder
        Dim whereStr As String
        Try
            whereStr = " UPPER(OUC_DESC) like '%" & Word.ToUpper.Replace("'", "''") & "%' AND OUTLET.OUC_MHCODE = '" + Session("HoCode").ToString.Trim.Replace("'", "''") + "' and rownum <=50 "
            dtbl = theIndentPreparationBLL.GetOutlets(whereStr)
            ' When no outlet matches, no Ul element is written at all, so the response body is
            ' empty rather than a "No Data Found" item.
            If dtbl.Rows.Count > 0 And Not IsNothing(dtbl) Then
                sb.AppendLine("<Ul>")
            End If
            Dim drw As DataRow
            For Each drw In dtbl.Rows
                ' Each item calls SelectOutlet with the description and the outlet code, in that
                ' order.
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SelectOutlet('" & JsArg(drw("OUC_DESC")) & "','" & JsArg(drw("OU_CODE")) & "');"">" & HighlightWord(drw("OUC_DESC").ToString, Word) & "</a></li>")
            Next
            ' The closing tag uses the same row count condition as the opening tag, so the markup
            ' stays balanced.
            If dtbl.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim iex As New GenFunction
            iex.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


End Class
