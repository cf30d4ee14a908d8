Imports System.Data
Imports Cylaza.Mediware.CAS.Core.SharedClass
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.SessionState
Partial Class PharmacyStore_PharmacyStoreAjaxRequest
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState
    ''' <summary>
    ''' Builds the batch-picker table used for returns and claims. When the HOC parameter is "Y" and
    ''' the query returns rows, batches whose purchase rate is not above zero are dropped. If that
    ''' leaves none, the "No Data Found" row appears. Each row's data-rate is the rate looked up
    ''' from the source document for document types P and G, and the batch's own ITN_PRATE
    ''' otherwise.
    ''' </summary>
    Private Sub PS_GetItemBatchesForReturn(ByVal sWord As String, ByVal ItemCode As String, ByVal StoreCode As String, Optional ByVal pucslno As String = "")
        Try
            Dim pdtItems As New DataTable
            Dim dt As New DataTable
            Dim sbHTML As New System.Text.StringBuilder
            Dim sHOCFlag As String = New PharmacyStoreBLL().GetHOCStockAdjvalParam()
            ' Quantities default to 2 decimals. When the session holds a non-blank StoreCounter,
            ' PSN_GRNQTYDECIMAL from the first store-parameter row is used instead.
            Dim Numratio As Integer = 2
            If Not IsNothing(Session("StoreCounter")) AndAlso Session("StoreCounter").ToString().Trim().Length > 0 Then
                Numratio = CInt(New PharmacyStoreBLL().GetStoreParams(Session("StoreCounter")).Rows(0)("PSN_GRNQTYDECIMAL"))
            End If
            If sHOCFlag.Trim() = "Y" Then
                dt = New PharmacyStoreBLL().GetBatchDetailsForReturnAndClaim(sWord.ToUpper, ItemCode, StoreCode, pucslno)
                If dt.Rows.Count > 0 Then
                    ' The DataView keeps only rows with ITN_PRATE greater than zero, copied into a
                    ' new table.
                    pdtItems = New DataView(dt, "ITN_PRATE>0", "", DataViewRowState.CurrentRows).ToTable()
                Else
                    ' When the first call returned no rows, the same call is made again and its
                    ' result is used unfiltered.
                    pdtItems = New PharmacyStoreBLL().GetBatchDetailsForReturnAndClaim(sWord.ToUpper, ItemCode, StoreCode, pucslno)
                End If
            Else
                pdtItems = New PharmacyStoreBLL().GetBatchDetailsForReturnAndClaim(sWord.ToUpper, ItemCode, StoreCode, pucslno)
            End If

            If Not IsNothing(pdtItems) Then
                sbHTML.AppendLine("<div  class='tablestyle' style='overflow:hidden;width:99%;'>")
                sbHTML.AppendLine("<table  cellspacing='1' border='1px' style='border-top:none;width:100%;border: none;' id='TblAutocomplte'>")
                sbHTML.AppendLine("<tbody>")
                sbHTML.AppendLine("<tr><td style='text-align:left;'><b>Batch#</b></td><td style='text-align:left;'><b>Exp. Date</b></td><td style='text-align:right;'><b>Qty(No.)</b></td><td style='text-align:right;'><b>Selling Rate</b></td><td style='text-align:right;'><b>MRP</b></td><td style='text-align:left;'><b>Supplier</b></td></tr>")
                If pdtItems.Rows.Count > 0 Then
                    Dim i As Integer = 1
                    Dim PurRate As Double = 0.00
                    Dim ItemPur As String = ""
                    For Each dr As DataRow In pdtItems.Rows
                        ' For document types P and G, the rate comes from GetItemPrate using
                        ' document number, type, item code and serial. Every other type uses the
                        ' batch row's ITN_PRATE.
                        Select Case dr("ITC_DOCTYPE")
                            Case "P"
                                PurRate = Convert.ToDouble(New PharmacyStoreBLL().GetItemPrate(dr("ITC_DOCNO"), dr("ITC_DOCTYPE"), dr("IT_CODE"), dr("ITC_SLNO")))
                            Case "G"
                                PurRate = Convert.ToDouble(New PharmacyStoreBLL().GetItemPrate(dr("ITC_DOCNO"), dr("ITC_DOCTYPE"), dr("IT_CODE"), dr("ITC_SLNO")))
                            Case Else
                                PurRate = dr("ITN_PRATE")
                        End Select
                        ' ITC_PURTYPE is mapped to a label: P to Pack, N to No and B to Box.
                        ' ItemPur is declared outside the loop, so any other code keeps the
                        ' previous row's label, or "" on the first row.
                        Select Case dr("ITC_PURTYPE")
                            Case "P"
                                ItemPur = "Pack"
                            Case "N"
                                ItemPur = "No"
                            Case "B"
                                ItemPur = "Box"
                        End Select
                        ' Rates and original MRP use InvDecimal places with grouping off
                        ' (TriState.False), so with 2 places 1234.5 becomes 1234.50 rather than
                        ' 1,234.50. data-mrp omits that argument and uses default grouping. Batch
                        ' and expiry cells stay blank unless MCC_BATCHRQD is "Y". The "Selling
                        ' Rate" column shows ITN_MRP, the "MRP" column shows ITN_ORIGINALMRP, and
                        ' quantity uses Numratio places.
                        sbHTML.AppendLine("<tr class='trclass'" & "tabindex='" & CStr(i) & "'" & " onclick='SetBatchItems(this)' data-taxper='" & FormatNumber(dr("TXN_PURPER"), CInt(decimalCount), , , TriState.False) & "' data-rate='" & FormatNumber(PurRate, InvDecimal, , , TriState.False) & "' data-sucode='" & System.Web.HttpUtility.HtmlEncode(dr("SU_CODE")) & "' data-qty='" & dr("ITN_QTY") & "' data-doctype='" & dr("ITC_DOCTYPE") & "'data-itemType='" & ItemPur & "' data-docno='" & System.Web.HttpUtility.HtmlEncode(dr("ITC_DOCNO")) & "' data-docdate='" & New GenFunction().GetDateString(dr("ITD_DOCDT"), "dd/MM/yyyy") & "' data-itcslno='" & System.Web.HttpUtility.HtmlEncode(dr("ITC_SLNO")) & "' data-prate='" & FormatNumber(dr("ITN_PRATE"), InvDecimal, , , TriState.False) & "' data-purtype='" & dr("ITC_PURTYPE") & "' data-mrptype='" & dr("ITC_MRPTYPE") & "' data-prnstval='" & FormatNumber(dr("ITN_PRATE"), InvDecimal, , , TriState.False) & "' data-mrp='" & FormatNumber(dr("ITN_MRP"), InvDecimal) & "' data-itnstrip='" & dr("ITN_STRIP") & "' data-itnbox='" & dr("ITN_PACK") & "' data-qtyinbx='" & dr("QtyInBox") & "' data-origmrp='" & FormatNumber(dr("ITN_ORIGINALMRP"), InvDecimal, , , TriState.False) & "' data-txcode='" & System.Web.HttpUtility.HtmlEncode(dr("TX_CODE")) & "' data-barcode='" & System.Web.HttpUtility.HtmlEncode(dr("PDN_BARCODE")) & "'  data-taxdesc='" & System.Web.HttpUtility.HtmlEncode(dr("TXC_DESC")) & "' data-salper='" & FormatNumber(dr("TXN_SALPER"), CInt(decimalCount), , , TriState.False) & "' data-supplier='" & System.Web.HttpUtility.HtmlEncode(dr("SUC_NAME")) & "' data-batchrqd='" & dr("MCC_BATCHRQD") & "' data-batchno='" & System.Web.HttpUtility.HtmlEncode(dr("ITC_BATCHNO")) & "' data-expirydate='" & If(Not IsDBNull(dr("ITD_EXPDATE")) = True, New GenFunction().GetDateString(dr("ITD_EXPDATE"), "dd/MM/yyyy"), "") & "'data-freeQtyTax='" & dr("TXC_FREEQTYTAX") & "' >" & "<td style='text-align:left;'>" & IIf(dr("MCC_BATCHRQD").ToString.Trim() = "Y", System.Web.HttpUtility.HtmlEncode(dr("ITC_BATCHNO")), "") & "</td><td style='text-align:left;'>" & IIf(dr("MCC_BATCHRQD").ToString.Trim() = "Y", If(Not IsDBNull(dr("ITD_EXPDATE")) = True, New GenFunction().GetDateString(dr("ITD_EXPDATE"), "dd/MM/yyyy"), ""), "") & "</td><td style='text-align:right;'>" & FormatNumber(dr("ITN_QTY"), Numratio, , , TriState.False) & "</td><td style='text-align:right;'>" & FormatNumber(dr("ITN_MRP"), InvDecimal, , , TriState.False) & "</td><td style='text-align:right;'>" & FormatNumber(dr("ITN_ORIGINALMRP"), InvDecimal, , , TriState.False) & "</td><td style='text-align:left;'>" & System.Web.HttpUtility.HtmlEncode(dr("SUC_NAME")) & "</td></tr>")
                        ' tabindex here starts at 1, while the requisition batch table starts at
                        ' 0.
                        i = i + 1
                    Next

                Else
                    sbHTML.AppendLine("<tr id='spnError'><td colspan='6'><b> No Data Found </b></td></tr>")
                End If
                sbHTML.AppendLine("</tbody></table>")
                sbHTML.AppendLine("</div>")
            End If
            Response.Write(sbHTML.ToString())
        Catch ex As Exception
            ' A fresh builder is used, so any partly built table is discarded and only the error
            ' table is written. Nothing is logged on this path.
            Dim sbHTML As New System.Text.StringBuilder
            sbHTML.AppendLine("<div  class='tablestyle' style='overflow:hidden;width:99%;'>")
            sbHTML.AppendLine("<table  cellspacing='1' border='1px' style='border-top:none;width:100%;border: none;' id='TblAutocomplte'>")
            sbHTML.AppendLine("<tr id='spnError'><td colspan='5'><b> Error on loading  </b></td></tr>")
            sbHTML.AppendLine("</table>")
            sbHTML.AppendLine("</div>")
            Response.Write(sbHTML.ToString())
        End Try
    End Sub

End Class
