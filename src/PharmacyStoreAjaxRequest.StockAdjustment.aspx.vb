Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Web.SessionState
Imports System.Text

Partial Class PharmacyStore_PharmacyStoreAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Pharmacy Stock Adjustment"

    ''' <summary>
    ''' Writes an HTML table of an item's batches in one store for the stock-adjustment batch
    ''' picker. Hospital settings give the MRP decimal places, the data layer gives the batch rows,
    ''' and each row becomes a clickable tr whose data attributes carry the fields that
    ''' SetBatchItems receives. The response is written once at the end, so a failure anywhere is
    ''' only logged and nothing is sent.
    ''' </summary>
    Private Sub PS_GetItemBatchesForStockAdjustment(ByVal sWord As String, ByVal ItemCode As String, ByVal StoreCode As String)
        Dim objGen As New GenFunction
        Dim dr As DataRow
        Try
            Dim dt As New DataTable
            Dim sbHTML As New StringBuilder

            Dim objHospitalSettingDto As IndentHospitalSettingsDto = New IndentHospitalSettingsDto
            Dim objIndentbll As New IndentBLL
            objHospitalSettingDto = objIndentbll.GetHospitalSettings()
            ' HospitalDecimal sets the decimal places for the MRP cell. A non-numeric setting
            ' throws here, before any markup is built.
            Dim DecimalCount As Decimal = Convert.ToDecimal(objHospitalSettingDto.HospitalDecimal)
            Dim InvDecimalCount As Decimal = Convert.ToDecimal(objHospitalSettingDto.HospitalInventoryDecimal)
            ' The search word is upper-cased before it reaches the query. A Nothing word throws
            ' and is only logged.
            dt = New PharmacyStoreBLL().GetBatchDetailsForstockAdjustment(sWord.ToUpper(), ItemCode, StoreCode)

            ' When the data layer returns Nothing, sbHTML stays empty and the write below sends an
            ' empty response.
            If Not IsNothing(dt) Then

                sbHTML.AppendLine("<div  class='tablestyle' style='overflow:hidden;width:99%;'>")
                sbHTML.AppendLine("<table  cellspacing='1' border='1px' style='border-top:none;width:100%;border: none;' id='TblAutocomplte'>")
                sbHTML.AppendLine("<tbody>")
                sbHTML.AppendLine("<tr><td><b>Batch#</b></td><td><b>Exp Date</b></td><td><b>Qty</b></td><td><b>Mrp</b></td><td><b>Supplier</b></td></tr>")
                If dt.Rows.Count > 0 Then


                    ' Starts at 1, so the first batch row gets tabindex 1 and keyboard focus
                    ' follows row order.
                    Dim i As Integer = 1
                    Dim Rate As Double = 0.0
                    Dim ItemType As String = ""
                    Dim BatchRqd As String
                    For Each dr In dt.Rows
                        ' A DBNull purchase rate becomes 0 in data-rate, while data-prate still
                        ' carries the raw value.
                        Rate = If(IsDBNull(dr.Item("ITN_PRATE")), 0, dr.Item("ITN_PRATE"))
                        ' Only P, N and B are mapped. ItemType is declared outside the loop, so
                        ' any other code keeps the previous row's ItemType, or "" on the first
                        ' row.
                        Select Case dr.Item("ITC_PURTYPE")
                            Case "P"
                                ItemType = "Pack"
                            Case "N"
                                ItemType = "No"
                            Case "B"
                                ItemType = "Box"
                        End Select
                        ' A DBNull flag cannot be converted to String, so it throws and the whole
                        ' response is dropped.
                        BatchRqd = dr("MCC_BATCHRQD")
                        If BatchRqd = "N" Then

                            ' Non-batch row: the Batch# and Exp Date cells stay blank, but the
                            ' batch number and expiry still travel in batchNo and expDate. MRP
                            ' uses the hospital decimals without digit grouping, so 12.5 with
                            ' setting 2 gives "12.50".
                            sbHTML.AppendLine("<tr class='trclass'" & "tabindex='" & i & "' onclick='SetBatchItems(this)' data-taxper='" & dr("TXN_PURPER") & "' data-rate='" & Rate & "' batchNo='" & HttpUtility.HtmlEncode(dr("ITC_BATCHNO")) & "' isBatchRqd='" & dr("MCC_BATCHRQD") & "'expDate='" & objGen.GetDateString(dr("ITD_EXPDATE"), "dd/MM/yyyy") & "' data-sucode='" & HttpUtility.HtmlEncode(dr("SU_CODE")) & "' data-qty='" & dr("ITN_QTY") & "' data-doctype='" & dr("ITC_DOCTYPE") & "'data-itemType='" & ItemType & "' data-docno='" & HttpUtility.HtmlEncode(dr("ITC_DOCNO")) & "' data-docdate='" & objGen.GetDateString(dr("ITD_DOCDT"), "dd/MM/yyyy") & "' data-itcslno='" & HttpUtility.HtmlEncode(dr("ITC_SLNO")) & "' data-prate='" & dr("ITN_PRATE") & "' data-purtype='" & dr("ITC_PURTYPE") & "' data-mrptype='" & dr("ITC_MRPTYPE") & "') data-mrp='" & dr("ITN_MRP") & "' data-itnstrip='" & dr("ITN_STRIP") & "' data-itnbox='" & dr("ITN_PACK") & "' data-qtyinbx='" & dr("QtyInBox") & "' data-origmrp='" & dr("ITN_ORIGINALMRP") & "' data-txcode='" & HttpUtility.HtmlEncode(dr("TX_CODE")) & "' data-barcode='" & HttpUtility.HtmlEncode(dr("PDN_BARCODE")) & "'  data-taxdesc='" & HttpUtility.HtmlEncode(dr("TXC_DESC")) & "' data-salper='" & dr("TXN_SALPER") & "' data-supplier='" & HttpUtility.HtmlEncode(dr("SUC_NAME")) & "' >" & "<td> </td><td> </td><td>" & dr("ITN_QTY") & "</td><td>" & FormatNumber(dr("ITN_MRP"), DecimalCount, TriState.UseDefault, TriState.UseDefault, TriState.False) & "</td><td>" & HttpUtility.HtmlEncode(dr("SUC_NAME")) & "</td>" & "    " & "</tr>")

                        ElseIf BatchRqd = "Y" Then


                            ' Batch row: the visible cells show the batch number and the expiry,
                            ' which is empty when DBNull, and the row has no expDate attribute.
                            ' HTML attribute names ignore case, so batchNO here and batchNo above
                            ' reach the page as the same attribute.
                            sbHTML.AppendLine("<tr class='trclass'" & "tabindex='" & i & "' onclick='SetBatchItems(this)' data-taxper='" & dr("TXN_PURPER") & "' data-rate='" & Rate & "' batchNO='" & HttpUtility.HtmlEncode(dr("ITC_BATCHNO")) & "' isBatchRqd='" & dr("MCC_BATCHRQD") & "' data-sucode='" & HttpUtility.HtmlEncode(dr("SU_CODE")) & "' data-qty='" & dr("ITN_QTY") & "' data-doctype='" & dr("ITC_DOCTYPE") & "'data-itemType='" & ItemType & "' data-docno='" & HttpUtility.HtmlEncode(dr("ITC_DOCNO")) & "' data-docdate='" & objGen.GetDateString(dr("ITD_DOCDT"), "dd/MM/yyyy") & "' data-itcslno='" & HttpUtility.HtmlEncode(dr("ITC_SLNO")) & "' data-prate='" & dr("ITN_PRATE") & "' data-purtype='" & dr("ITC_PURTYPE") & "' data-mrptype='" & dr("ITC_MRPTYPE") & "') data-mrp='" & dr("ITN_MRP") & "' data-itnstrip='" & dr("ITN_STRIP") & "' data-itnbox='" & dr("ITN_PACK") & "' data-qtyinbx='" & dr("QtyInBox") & "' data-origmrp='" & dr("ITN_ORIGINALMRP") & "' data-txcode='" & HttpUtility.HtmlEncode(dr("TX_CODE")) & "' data-barcode='" & HttpUtility.HtmlEncode(dr("PDN_BARCODE")) & "'  data-taxdesc='" & HttpUtility.HtmlEncode(dr("TXC_DESC")) & "' data-salper='" & dr("TXN_SALPER") & "' data-supplier='" & HttpUtility.HtmlEncode(dr("SUC_NAME")) & "' >" & "<td>" & HttpUtility.HtmlEncode(dr("ITC_BATCHNO")) & "</td><td>" & If(IsDBNull(dr("ITD_EXPDATE")), "", objGen.GetDateString(dr("ITD_EXPDATE"), "dd/MM/yyyy")) & "</td><td>" & dr("ITN_QTY") & "</td><td>" & FormatNumber(dr("ITN_MRP"), DecimalCount, TriState.UseDefault, TriState.UseDefault, TriState.False) & "</td><td>" & HttpUtility.HtmlEncode(dr("SUC_NAME")) & "</td></tr>")

                        End If
                        ' Counted for every row, so a row whose flag is neither N nor Y is skipped
                        ' but still leaves a gap in tabindex.
                        i = i + 1
                    Next


                Else
                    ' Spans all five header columns so the message fills the row.
                    sbHTML.AppendLine("<tr id='spnError'><td colspan='5'><b> No Data Found </b></td></tr>")
                End If
                sbHTML.AppendLine("</tbody></table>")
                sbHTML.AppendLine("</div>")
            End If
            Response.Write(sbHTML.ToString())
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the same batch table for the general batch lookup and passes sFrom through to the
    ''' data layer. Every row is batch-style: batch and expiry are always shown and are sent as
    ''' data-batchno and data-expirydate. The raw ITN_PRATE is used for data-rate without a zero
    ''' default.
    ''' </summary>
    Private Sub PS_GetItemBatches(ByVal sWord As String, ByVal ItemCode As String, ByVal StoreCode As String, ByVal sFrom As String)
        Dim objGen As New GenFunction
        Try
            Dim sbHTML As New StringBuilder
            Dim dt As DataTable = New PharmacyStoreBLL().GetBatchDetails(sWord.ToUpper(), ItemCode, StoreCode, sFrom)

            sbHTML.AppendLine("<div  class='tablestyle' style='overflow:hidden;width:99%;'>")
            sbHTML.AppendLine("<table  cellspacing='1' border='1px' style='border-top:none;width:100%;border: none;' id='TblAutocomplte'>")
            sbHTML.AppendLine("<tbody>")
            sbHTML.AppendLine("<tr><td><b>Batch#</b></td><td><b>Exp Date</b></td><td><b>Qty</b></td><td><b>Mrp</b></td><td><b>Supplier</b></td></tr>")
            ' There is no Nothing check here. A Nothing table throws and is only logged, leaving
            ' the response empty.
            If dt.Rows.Count > 0 Then
                Dim i As Integer = 1
                For Each dr As DataRow In dt.Rows
                    sbHTML.AppendLine("<tr class='trclass'" & "tabindex='" & i & "' onclick='SetBatchItems(this)' data-taxper='" & dr("TXN_PURPER") & "' data-rate='" & dr("ITN_PRATE") & "' data-batchno='" & HttpUtility.HtmlEncode(dr("ITC_BATCHNO")) & "' data-expirydate='" & objGen.GetDateString(dr("ITD_EXPDATE"), "dd/MM/yyyy") & "' data-sucode='" & HttpUtility.HtmlEncode(dr("SU_CODE")) & "' data-qty='" & dr("ITN_QTY") & "' data-doctype='" & dr("ITC_DOCTYPE") & "' data-docno='" & HttpUtility.HtmlEncode(dr("ITC_DOCNO")) & "' data-docdate='" & objGen.GetDateString(dr("ITD_DOCDT"), "dd/MM/yyyy") & "' data-itcslno='" & HttpUtility.HtmlEncode(dr("ITC_SLNO")) & "' data-prate='" & dr("ITN_PRATE") & "' data-purtype='" & dr("ITC_PURTYPE") & "' data-mrptype='" & dr("ITC_MRPTYPE") & "' data-mrp='" & dr("ITN_MRP") & "' data-itnstrip='" & dr("ITN_STRIP") & "' data-itnbox='" & dr("ITN_PACK") & "' data-qtyinbx='" & dr("QtyInBox") & "' data-origmrp='" & dr("ITN_ORIGINALMRP") & "' data-txcode='" & HttpUtility.HtmlEncode(dr("TX_CODE")) & "' data-barcode='" & HttpUtility.HtmlEncode(dr("PDN_BARCODE")) & "' data-taxdesc='" & HttpUtility.HtmlEncode(dr("TXC_DESC")) & "' data-salper='" & dr("TXN_SALPER") & "' data-supplier='" & HttpUtility.HtmlEncode(dr("SUC_NAME")) & "' >" & "<td>" & HttpUtility.HtmlEncode(dr("ITC_BATCHNO")) & "</td><td>" & objGen.GetDateString(dr("ITD_EXPDATE"), "dd/MM/yyyy") & "</td><td>" & dr("ITN_QTY") & "</td><td>" & FormatNumber(dr("ITN_MRP"), decimalCount, TriState.UseDefault, TriState.UseDefault, TriState.False) & "</td><td>" & HttpUtility.HtmlEncode(dr("SUC_NAME")) & "</td></tr>")
                    i = i + 1
                Next
            Else
                sbHTML.AppendLine("<tr id='spnError'><td colspan='5'><b> No Data Found </b></td></tr>")
            End If
            sbHTML.AppendLine("</tbody></table>")
            sbHTML.AppendLine("</div>")
            Response.Write(sbHTML.ToString())
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a ul of manufacturers matching Word. Each link calls SelectManufacturer with the
    ''' description and code and shows the description with the word highlighted by HighlightWord.
    ''' </summary>
    Private Sub PO_Manufacturer(ByVal Word As String)
        Dim objm As New PharmacyStoreBLL
        Dim dt As DataTable
        Dim dr As DataRow
        dt = New DataTable
        Dim sh As New StringBuilder
        Try

            dt = objm.GetManufacturer(Word)
            ' The ul is opened and closed only when rows exist, so an empty result writes an empty
            ' response rather than an empty list.
            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                sh.AppendLine("<Ul>")
            End If
            For Each dr In dt.Rows
                ' Each argument is JavaScript-encoded and then attribute-encoded, in the same
                ' order JsArg uses, because the onclick attribute is HTML-decoded before the
                ' script runs.
                sh.AppendLine("<li><a style='width:80%; float:left;padding:3px;' href='javascript:void(0)' onclick=""javascript:SelectManufacturer('" + HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("MFC_DESC").ToString)) + "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("MF_CODE").ToString)) & "' );"">" & HighlightWord(dr("MFC_DESC").ToString, Word) & "</a><div class=""Clear""></div> " & " </li>")
            Next
            If dt.Rows.Count > 0 Then
                sh.AppendLine("</Ul>")
            End If

            Response.Write(sh.ToString())
        Catch ex As Exception

            Dim objGen As New GenFunction
            ' sh may already hold the opening ul and some items, so this error list is appended
            ' after a partial list.
            sh.AppendLine("<Ul >Error ")
            sh.AppendLine("</Ul>")
            Response.Write(sh.ToString())
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Follows the PO_Manufacturer pattern for delivery descriptions, except that SelectDelivery
    ''' receives only the description and no code.
    ''' </summary>
    Private Sub PO_Delivery(ByVal Word As String)
        Dim objm As New PharmacyStoreBLL
        Dim dt As DataTable
        Dim dr As DataRow
        dt = New DataTable
        Dim sh As New StringBuilder
        Try

            dt = objm.GetDelivery(Word)
            If dt.Rows.Count > 0 And Not IsNothing(dt) Then
                sh.AppendLine("<Ul>")
            End If
            For Each dr In dt.Rows
                ' The description is encoded for the script argument, while HighlightWord encodes
                ' the visible text separately.
                sh.AppendLine("<li><a style=""width:100%; float:left"" href='javascript:void(0)' onclick=""javascript:SelectDelivery('" + HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("POC_DESCRIPTION").ToString)) + "');"">" + HighlightWord(dr("POC_DESCRIPTION").ToString, Word) + "</a><div class=""Clear""></div> " + " </li>")
            Next
            If dt.Rows.Count > 0 Then
                sh.AppendLine("</Ul>")
            End If

            Response.Write(sh.ToString())
        Catch ex As Exception

            Dim objGen As New GenFunction
            ' As in PO_Manufacturer, any items built before the failure are sent ahead of the
            ' error list.
            sh.AppendLine("<Ul >Error ")
            sh.AppendLine("</Ul>")
            Response.Write(sh.ToString())
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

End Class
