' Builds HTML fragments for Ajax calls and writes each one straight to the response: two lists of
' store stock items for search pick-lists, and a table of item master details. Each method asks
' PharmacyStoreBLL for a DataTable and turns its rows into markup. In the list methods, each row
' becomes an anchor whose onclick calls a client-side function, with row values encoded by JsArg
' and the search word marked by HighlightWord. Any exception is caught, and its HTML-encoded
' message is written in place of the fragment. The methods share no state beyond the page's
' Response and Server objects.
Imports System.Web.Services
Imports Cylaza.Mediware.CAS.Domain
Imports System.Xml.Serialization
Imports System.Xml.XPath
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Drawing
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Data
Imports System.Web

Partial Class PharmacyStore_PharmacyStoreAjaxRequest
    Inherits System.Web.UI.Page


#Region "PS_GetStoreMedstockList Ajax Script"
    ''' <summary>
    ''' PS_GetStoreMedstockList:Script to get the medication details
    ''' </summary>
    Private Sub PS_GetStoreMedStockList(ByVal StCode As String, Optional ByVal McCode As String = "", Optional ByVal sWord As String = "", Optional ByVal Mode As String = "", Optional ByVal ReqHoCode As String = "", Optional ByVal sFromStCode As String = "")
        Dim obj As New PharmacyStoreBLL
        Dim dt As New DataTable
        Dim sBuilder As New StringBuilder()
        Dim objIndBLL As New IndentBLL
        Dim hospitalDecimal As String
        Try
            ' The decimal count is read before the stock query and later passed through CInt as
            ' the number of digits for the quantity. If it is not numeric, the formatting step
            ' throws and the Catch writes only the error message. Nothing is written before the
            ' final Response.Write, so no partial list reaches the client.
            hospitalDecimal = objIndBLL.GetHospitalSettings.HospitalDecimal
            ' All filters are passed to the data layer as given; optional parameters that were
            ' left out arrive as empty strings.
            dt = obj.MedStockFromStore(StCode, McCode, sWord, Mode, ReqHoCode, sFromStCode)

            ' An empty result still produces a UL with one red message item, so the client always
            ' receives a list and never an empty body.
            If dt.Rows.Count > 0 Then
                sBuilder.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    ' With an empty Mode, the entry shows the description with the search word
                    ' marked, an "A" badge for asset items and the formatted quantity on hand. Any
                    ' other Mode shows only the marked alias. Both branches pass the same eleven
                    ' values to InsertMedDetailsStore.
                    If Mode = "" Then
                        ' MedCode is URL-encoded before JsArg, so after the browser unescapes the
                        ' script string the client function receives the URL-encoded code.
                        ' FormatNumber uses the hospital decimal count with digit grouping off.
                        ' For example, QOH 1234.5 with a setting of "2" displays as 1234.50.
                        sBuilder.AppendLine("<li>" & "<a style='height: 21px;padding-top: 8px;' href='javascript:void(0)' onclick=""javascript:InsertMedDetailsStore('" & JsArg(dr("MedDesc")) & "','" & JsArg(Server.UrlEncode(dr("MedCode"))) & "','" & JsArg(dr("MedAlias")) & "','" & JsArg(dr("MC_CODE")) & "','" & JsArg(dr("MCC_DESC")) & "','" & JsArg(dr("SOQ")) & "','" & JsArg(dr("UNC_ALIAS")) & "','" & JsArg(dr("BOX")) & "','" & JsArg(dr("MedStrips")) & "' ,'" & JsArg(dr("ITC_ASSESTITEM")) & "','" & JsArg(dr("ORGQOH")) & "');"">" & HighlightWord(dr("MedDesc").ToString(), sWord) & IIf(dr("ITC_ASSESTITEM") <> "Y", "", "<b><span title='Asset Item' class='ItemType'>A</span></b>") & " <i style=""padding-left:10px; float:right""> " & FormatNumber(CDbl(dr("QOH").ToString), CInt(hospitalDecimal.Trim), , , TriState.False) & "</i></a>" & "</li>")
                    Else
                        sBuilder.AppendLine("<li>" & "<a style='height: 21px;padding-top: 8px;' href='javascript:void(0)' onclick=""javascript:InsertMedDetailsStore('" & JsArg(dr("MedDesc")) & "','" & JsArg(Server.UrlEncode(dr("MedCode"))) & "','" & JsArg(dr("MedAlias")) & "','" & JsArg(dr("MC_CODE")) & "','" & JsArg(dr("MCC_DESC")) & "','" & JsArg(dr("SOQ")) & "','" & JsArg(dr("UNC_ALIAS")) & "','" & JsArg(dr("BOX")) & "','" & JsArg(dr("MedStrips")) & "' ,'" & JsArg(dr("ITC_ASSESTITEM")) & "','" & JsArg(dr("ORGQOH")) & "');"">" & HighlightWord(dr("MedAlias").ToString(), sWord) & "</a>" & "</li>")
                    End If
                Next
                sBuilder.AppendLine("</Ul>")
            Else
                sBuilder.AppendLine("<Ul>")
                sBuilder.AppendLine("<li>" + "<a><span style='color:red'>No Item Found on Selected Store</span></a>" + "</li>")
                sBuilder.AppendLine("</Ul>")
            End If
            ' The whole fragment is sent in one write, after the loop has finished.
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            ' The message is HTML-encoded so that it shows as text wherever the client inserts the
            ' response.
            Response.Write(HttpUtility.HtmlEncode(ex.Message))
        End Try
    End Sub
#End Region
#Region "GetItemMasterEnquiry"
    ''' <summary>
    ''' Renders the first row of the enquiry result as table rows. Each row has a label cell, a
    ''' colon cell and either one value cell spanning two columns or two cells holding a short code
    ''' and its full text. Any further rows in the result are ignored.
    ''' </summary>
    Private Sub GetItemMasterEnquiry(ByVal ItCode As String, ByVal StCode As String)
        Dim objBLL As New PharmacyStoreBLL

        Dim dtEnq As New DataTable
        Dim sBuilder As New StringBuilder
        Try
            dtEnq = objBLL.GetItemMasterEnquiry(ItCode, StCode)
            ' When the result has no rows, nothing is appended and the final write sends an empty
            ' string.
            If Not IsNothing(dtEnq) And dtEnq.Rows.Count > 0 Then
                sBuilder.Clear()
                ' The header section is emitted empty, and the body opens on the same line.
                sBuilder.AppendLine("<thead>")
                sBuilder.AppendLine("</thead><tbody>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Item Code" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                ' Each column is checked for DBNull before use, so a missing value gives an empty
                ' cell instead of a conversion error. Values that are present are HTML-encoded.
                If Not IsDBNull(dtEnq.Rows(0)("ITEMCODE")) Then
                    sBuilder.AppendLine("<td colspan='2'>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("ITEMCODE")) & "</td>")
                Else
                    sBuilder.AppendLine("<td colspan='2'>" & "</td>")
                End If

                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Item Description" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                If Not IsDBNull(dtEnq.Rows(0)("ITEMDESC")) Then
                    sBuilder.AppendLine("<td colspan='2' style='white-space: initial;'>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("ITEMDESC")) & "</td>")
                Else
                    sBuilder.AppendLine("<td colspan='2'>" & "</td>")
                End If


                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Item Short Description" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                ' The short description is a fixed "NA"; no column is read for it.
                sBuilder.AppendLine("<td colspan='2'>" + "NA" + "</td>")
                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Item Type" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                ' Rows such as item type, major code and minor code hold two values, so they use
                ' two plain cells. Single-value rows instead span both columns with colspan='2'.
                If Not IsDBNull(dtEnq.Rows(0)("ITEMTYPESHORT")) Then
                    sBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("ITEMTYPESHORT")) & "</td>")
                Else
                    sBuilder.AppendLine("<td>" & "</td>")
                End If
                If Not IsDBNull(dtEnq.Rows(0)("ITEMTYPE")) Then
                    sBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("ITEMTYPE")) & "</td>")
                Else
                    sBuilder.AppendLine("<td>" & "</td>")
                End If

                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Major Code Description" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                If Not IsDBNull(dtEnq.Rows(0)("MAJORCODESHORT")) Then
                    sBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("MAJORCODESHORT")) & "</td>")
                Else
                    sBuilder.AppendLine("<td>" & "</td>")
                End If
                If Not IsDBNull(dtEnq.Rows(0)("MAJORCODE")) Then
                    sBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("MAJORCODE")) & "</td>")
                Else
                    sBuilder.AppendLine("<td>" & "</td>")
                End If
                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Minor Code Description" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                If Not IsDBNull(dtEnq.Rows(0)("MINORCODESHORT")) Then
                    sBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("MINORCODESHORT")) & "</td>")
                Else
                    sBuilder.AppendLine("<td>" & "</td>")
                End If
                If Not IsDBNull(dtEnq.Rows(0)("MINORCODE")) Then
                    sBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("MINORCODE")) & "</td>")
                Else
                    sBuilder.AppendLine("<td>" & "</td>")
                End If
                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Unit of Measurement" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                If Not IsDBNull(dtEnq.Rows(0)("UNC_DESC")) Then
                    sBuilder.AppendLine("<td colspan='2'>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("UNC_DESC")) & "</td>")
                Else
                    sBuilder.AppendLine("<td colspan='2'>" & "</td>")
                End If
                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Narcotic Drug" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                If Not IsDBNull(dtEnq.Rows(0)("NARCOTICDRUG")) Then
                    ' Only the exact value "N" maps to "No"; any other non-null value, such as
                    ' "Y", "X" or an empty string, displays "Yes".
                    sBuilder.AppendLine("<td colspan='2'>" & IIf(dtEnq.Rows(0)("NARCOTICDRUG") = "N", "No", "Yes") & "</td>")
                Else
                    sBuilder.AppendLine("<td colspan='2'>" & "</td>")
                End If
                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Batch or Non Batch" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                If Not IsDBNull(dtEnq.Rows(0)("BATCHREQUIRED")) Then
                    ' As with the other flags, "N" gives "Non-Batch Item" and every other non-null
                    ' value gives "Batch Item".
                    sBuilder.AppendLine("<td colspan='2'>" & IIf(dtEnq.Rows(0)("BATCHREQUIRED") = "N", "Non-Batch Item", "Batch Item") & "</td>")
                Else
                    sBuilder.AppendLine("<td colspan='2'>" & "</td>")
                End If
                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "VED" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                ' VED is shown as stored, encoded but not mapped to any label.
                If Not IsDBNull(dtEnq.Rows(0)("VED")) Then
                    sBuilder.AppendLine("<td colspan='2'>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("VED")) & "</td>")
                Else
                    sBuilder.AppendLine("<td colspan='2'>" & "</td>")
                End If
                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Active Status" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                If Not IsDBNull(dtEnq.Rows(0)("ACTIVESTATUS")) Then
                    ' The active flag follows the same rule: "N" shows "No", and anything else
                    ' non-null shows "Yes".
                    sBuilder.AppendLine("<td colspan='2'>" & IIf(dtEnq.Rows(0)("ACTIVESTATUS") = "N", "No", "Yes") & "</td>")
                Else
                    sBuilder.AppendLine("<td colspan='2'>" & "</td>")
                End If
                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Sell Price" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                ' Prices and tax are written as the stored value's text, without the hospital
                ' decimal formatting used for stock quantities in the list methods.
                If Not IsDBNull(dtEnq.Rows(0)("SELLPRICE")) Then
                    sBuilder.AppendLine("<td colspan='2'>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("SELLPRICE")) & "</td>")
                Else
                    sBuilder.AppendLine("<td colspan='2'>" & "</td>")
                End If
                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Pur Price" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                If Not IsDBNull(dtEnq.Rows(0)("PURPRICE")) Then
                    sBuilder.AppendLine("<td colspan='2'>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("PURPRICE")) & "</td>")
                Else
                    sBuilder.AppendLine("<td colspan='2'>" & "</td>")
                End If

                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Sales Tax" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                If Not IsDBNull(dtEnq.Rows(0)("SALESTAX")) Then
                    sBuilder.AppendLine("<td colspan='2'>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("SALESTAX")) & "</td>")
                Else
                    sBuilder.AppendLine("<td colspan='2'>" & "</td>")
                End If

                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Primary Store" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                If Not IsDBNull(dtEnq.Rows(0)("PRIMARYSTORE")) Then
                    sBuilder.AppendLine("<td colspan='2'>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("PRIMARYSTORE")) & "</td>")
                Else
                    sBuilder.AppendLine("<td colspan='2'>" & "</td>")
                End If

                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Stocked Item" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                If Not IsDBNull(dtEnq.Rows(0)("STOCKABLE")) Then
                    ' Stockable uses the same "N" means "No", otherwise "Yes" mapping.
                    sBuilder.AppendLine("<td colspan='2'>" & IIf(dtEnq.Rows(0)("STOCKABLE") = "N", "No", "Yes") & "</td>")
                Else
                    sBuilder.AppendLine("<td colspan='2'>" & "</td>")
                End If
                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td style='text-align:left;width:20%;;'>" + "Generic Name" + "</td>")
                sBuilder.AppendLine("<td style='width:1%;'>" + ":" + "</td>")
                If Not IsDBNull(dtEnq.Rows(0)("CMC_DESC")) Then
                    sBuilder.AppendLine("<td colspan='2'>" & HttpUtility.HtmlEncode(dtEnq.Rows(0)("CMC_DESC")) & "</td>")
                Else
                    sBuilder.AppendLine("<td colspan='2'>" & "</td>")
                End If

                sBuilder.AppendLine("</tr>")
                sBuilder.AppendLine("</tbody>")

            End If

            ' If anything above throws, this write is skipped and the Catch writes the error message.
            Response.Write(sBuilder.ToString)
        Catch ex As Exception
            Response.Write(HttpUtility.HtmlEncode(ex.Message))
        Finally
            ' The table is disposed after the response has been written, whether the method
            ' succeeded or failed.
            dtEnq.Dispose()

        End Try
    End Sub
#End Region
#Region "PS_GetRetStoreMedStockList Ajax Script"
    ''' <summary>
    ''' PS_GetRetStoreMedStockList:Script to get the medication details
    ''' </summary>
    Private Sub PS_GetStoreRetMedStockList(ByVal StCode As String, ByVal OuCode As String, ByVal Mode As String, Optional ByVal McCode As String = "", Optional ByVal sWord As String = "")
        Dim obj As New PharmacyStoreBLL
        Dim dt As New DataTable
        Dim sBuilder As New StringBuilder()
        Try
            ' A Nothing category code is replaced by an empty string before the data layer call;
            ' the other arguments are passed unchanged.
            If IsNothing(McCode) Then McCode = ""
            dt = obj.MedStockReturnFromStore(StCode, OuCode, Mode, McCode, sWord)
            If dt.Rows.Count > 0 Then
                sBuilder.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    ' Return entries show only the description with the search word marked. They
                    ' pass six values to InsertMedReturnDetailsStore, with the stockable flag
                    ' first and the URL-encoded MedCode third.
                    sBuilder.AppendLine("<li>" & "<a href='javascript:void(0)' onclick=""javascript:InsertMedReturnDetailsStore('" & JsArg(dr("MCC_STOCKABLE")) & "','" & JsArg(dr("MedDesc")) & "','" & JsArg(Server.UrlEncode(dr("MedCode"))) & "','" & JsArg(dr("MedAlias")) & "','" & JsArg(dr("MC_CODE")) & "','" & JsArg(dr("MCC_DESC")) & "');"">" & HighlightWord(dr("MedDesc").ToString(), sWord) & "</a>" & "</li>")
                Next

                sBuilder.AppendLine("</Ul>")
            Else
                sBuilder.AppendLine("<Ul>")
                ' Like the stock list, an empty result yields a one-item UL with a red message
                ' rather than an empty response.
                sBuilder.AppendLine("<li>" + "<a><span style='color:red'>No Items Found on Selected Store</span></a>" + "</li>")
                sBuilder.AppendLine("</Ul>")
            End If
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            Response.Write(HttpUtility.HtmlEncode(ex.Message))
        End Try
    End Sub
#End Region

    Private Function JsArg(ByVal value As Object) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(value)))
    End Function

    ''' <summary>
    ''' Wraps every case-insensitive occurrence of the search word in a red span and HTML-encodes
    ''' the text between matches. For example, "Paracetamol" with "CET" gives Para&lt;span
    ''' style='color:red'&gt;cet&lt;/span&gt;amol, keeping the original casing because m.Value is
    ''' used. Regex.Escape makes characters such as "." or "(" match literally. An empty word
    ''' matches at every position, adding empty spans while leaving the visible text unchanged.
    ''' </summary>
    Private Function HighlightWord(ByVal text As String, ByVal sWord As String) As String
        Dim result As New StringBuilder()
        Dim lastIndex As Integer = 0
        For Each m As Match In Regex.Matches(text, Regex.Escape(sWord), RegexOptions.IgnoreCase)
            ' Matching runs on the raw text, and each slice is encoded on its own. Encoding first
            ' would shift the match indexes and let the word match inside entities such as &amp;.
            result.Append(HttpUtility.HtmlEncode(text.Substring(lastIndex, m.Index - lastIndex)))
            ' Only the matched slice goes inside the span, and it is encoded separately from the
            ' surrounding text.
            result.Append("<span style='color:red'>" & HttpUtility.HtmlEncode(m.Value) & "</span>")
            ' Moving past the match means the next slice starts right after it, and Regex.Matches
            ' never returns overlapping matches.
            lastIndex = m.Index + m.Length
        Next
        ' Appends whatever follows the last match, or the whole encoded text when there was no
        ' match at all.
        result.Append(HttpUtility.HtmlEncode(text.Substring(lastIndex)))
        Return result.ToString()
    End Function

End Class
