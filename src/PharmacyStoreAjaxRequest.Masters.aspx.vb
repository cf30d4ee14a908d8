Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Sysatro.CAS.Domain.Lookup
Imports Cylaza.Sysatro.CAS.Infrastructure.ExceptionManagement
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Web
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Reflection
Imports Telerik.Web.UI
Imports System.Text
Imports System.Text.RegularExpressions

Partial Class PharmacyStore_PharmacyStoreAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes an HTML list of PO terms template names that contain word to the response. Each item
    ''' calls InsertForm with the template name and PO_SLNO, and the name is shown with matches
    ''' highlighted by HighlightMatches.
    ''' </summary>
    Public Sub GetPOTermsTemplates(Optional ByVal word As String = "")
        Dim sb As New System.Text.StringBuilder
        Dim strwhere As String = ""
        Dim DtPoTermsTempList As New DataTable

        Try
            ' The term is trimmed and uppercased to compare against UPPER(POC_TEMPLATENAME), and
            ' single quotes are doubled so it stays inside the SQL string literal. An empty word
            ' gives '%%', which matches every non-null name.
            strwhere = "upper(POC_TEMPLATENAME) like '%" & UCase(Trim(word)).Replace("'", "''") & "%'"

            DtPoTermsTempList = New PharmacyStoreBLL().GetPOTemplatesNames(strwhere)

            ' The <Ul> opens only when rows exist. The empty case below writes its own complete
            ' list with a single "No Data Found" item.
            If DtPoTermsTempList.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In DtPoTermsTempList.Rows
                sb.AppendLine("<li><a href=""javascript:InsertForm('" & JsArg(dr("POC_TEMPLATENAME")).Replace("%", "\u0025") & "','" & dr("PO_SLNO") & "');"">" & HighlightMatches(dr("POC_TEMPLATENAME").ToString, word, word) & "</a></li>")
            Next

            If DtPoTermsTempList.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            Else
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                sb.AppendLine("</Ul>")
            End If
            ' The output is buffered in sb and written once, so an exception anywhere earlier in
            ' the Try writes nothing to the response.
            Response.Write(sb.ToString())

        Catch ex As Exception
            Dim genFn As New GenFunction

            ' Logs the method name, message and request URL together with the exception. The
            ' client receives no error text.
            genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Lists stores whose PSC_DESC contains word, passing MhCode to GetStore. Each item calls
    ''' SelectStore with the description and ST_CODE.
    ''' </summary>
    Public Sub GetStoresList(Optional ByVal word As String = "", Optional ByVal MhCode As String = "", Optional ByVal St_Code As String = "")
        Dim objBllStockRecieve As New PharmacyStoreBLL()
        Dim dtStores As New DataTable()
        Dim sw As New System.Text.StringBuilder()
        Dim SearchCriteria As String = ""
        SearchCriteria = " UPPER(PSC_DESC) like '%" & word.ToUpper.Replace("'", "''") & "%'  "
        ' This query runs before the Try, so a failure here reaches the caller instead of being
        ' logged below.
        dtStores = objBllStockRecieve.GetStore(MhCode, "", SearchCriteria, "")
        Try
            If (dtStores.Rows.Count > 0 And Not IsNothing(dtStores)) Then
                sw.AppendLine("<Ul>")

                For Each drStore As DataRow In dtStores.Rows
                    ' The highlight text is word.ToUpper(), so a match on "pha" inside "Main
                    ' Pharmacy" is displayed as a red "PHA".
                    sw.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:SelectStore('" & JsArg(drStore("PSC_DESC")) & "','" & JsArg(drStore("ST_CODE")) & "');"">" & HighlightMatches(drStore("PSC_DESC").ToString(), word, word.ToUpper()) & "</a></li>")

                Next

                sw.AppendLine("</Ul>")
            Else
                sw.AppendLine("<Ul>")
                sw.AppendLine("<li><span style='color:red'>No Data Found</span></li>")
                sw.AppendLine("</Ul>")
            End If
            Response.Write(sw.ToString())
        Catch ex As Exception
            Dim genFn As New GenFunction
            ' Unlike the other handlers, this entry holds only a fixed prefix and the message,
            ' with no exception object or URL.
            genFn.AddToLogFile("PharmacyStoreAjaxRequest Options List " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Lists racks through GetRacklist, which receives word unchanged and does the filtering. Each
    ''' item calls InsertRack with the proper-cased full description and RK_CODE.
    ''' </summary>
    Public Sub GetRackList(Optional ByVal word As String = "")
        Dim sw As New System.Text.StringBuilder()
        Dim DtRackDetails As New DataTable
        Try
            DtRackDetails = New PharmacyStoreBLL().GetRacklist(word)
            If DtRackDetails.Rows.Count > 0 Then
                sw.AppendLine("<Ul style='white-space: nowrap;'>")
                For Each dr As DataRow In DtRackDetails.Rows
                    ' The click passes the full description, but a label longer than 50 characters
                    ' is cut to 47 characters of the trimmed, proper-cased text plus "...". A
                    ' 60-character name therefore shows as 50 characters.
                    sw.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertRack('" & JsArg(StrConv(dr("RKC_DESC"), VbStrConv.ProperCase)) & "','" & JsArg(dr("RK_CODE")) & "');"">" & HighlightMatches(CStr(IIf(Len(dr("RKC_DESC")) > 50, Left(StrConv(Trim(dr("RKC_DESC")), VbStrConv.ProperCase), 47) & "...", StrConv(Trim(dr("RKC_DESC")), VbStrConv.ProperCase))), word, word) & "</a></li>")
                Next
                sw.AppendLine("</Ul>")
            Else
                sw.AppendLine("<Ul>")
                sw.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                sw.AppendLine("</Ul>")
            End If
            Response.Write(sw.ToString())
        Catch ex As Exception
            Dim genFn As New GenFunction

            genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)

        End Try
    End Sub
    ''' <summary>
    ''' Follows the same layout as GetRackList for the rows from GetPoPayment. Each item calls
    ''' InsertPoPayment with PMC_DESC and PM_CODE, and labels are truncated the same way.
    ''' </summary>
    Public Sub GetPoPayment(Optional ByVal word As String = "")
        Dim sw As New System.Text.StringBuilder()
        Dim DtPaymentDetails As New DataTable
        Try
            DtPaymentDetails = New PharmacyStoreBLL().GetPoPayment(word)
            If DtPaymentDetails.Rows.Count > 0 Then
                sw.AppendLine("<Ul style='white-space: nowrap;'>")
                For Each dr As DataRow In DtPaymentDetails.Rows
                    sw.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertPoPayment('" & JsArg(StrConv(dr("PMC_DESC"), VbStrConv.ProperCase)) & "','" & JsArg(dr("PM_CODE")) & "');"">" & HighlightMatches(CStr(IIf(Len(dr("PMC_DESC")) > 50, Left(StrConv(Trim(dr("PMC_DESC")), VbStrConv.ProperCase), 47) & "...", StrConv(Trim(dr("PMC_DESC")), VbStrConv.ProperCase))), word, word) & "</a></li>")
                Next
                sw.AppendLine("</Ul>")
            Else
                sw.AppendLine("<Ul>")
                sw.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                sw.AppendLine("</Ul>")
            End If
            Response.Write(sw.ToString())
        Catch ex As Exception
            Dim genFn As New GenFunction

            genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)

        End Try
    End Sub

    ''' <summary>
    ''' Returns text HTML-encoded, with every case-insensitive literal occurrence of word replaced
    ''' by highlight inside a red span. For example, text "Paracetamol", word "para" and highlight
    ''' "PARA" give a red "PARA" followed by "cetamol".
    ''' </summary>
    Private Shared Function HighlightMatches(ByVal text As String, ByVal word As String, ByVal highlight As String) As String
        Dim result As New StringBuilder()
        Dim last As Integer = 0
        ' word is regex-escaped so characters such as "." or "(" match literally. An empty word
        ' matches at every position, which adds empty spans but keeps the text intact.
        For Each m As Match In Regex.Matches(If(text, ""), Regex.Escape(If(word, "")), RegexOptions.IgnoreCase)
            result.Append(HttpUtility.HtmlEncode(text.Substring(last, m.Index - last)))
            ' The highlight argument is emitted instead of the matched text, so the displayed case
            ' follows the caller.
            result.Append("<span style='color:red'>").Append(HttpUtility.HtmlEncode(highlight)).Append("</span>")
            last = m.Index + m.Length
        Next
        ' Appends the tail after the last match, or the whole encoded text when nothing matched.
        result.Append(HttpUtility.HtmlEncode(If(text, "").Substring(last)))
        Return result.ToString()
    End Function

End Class
