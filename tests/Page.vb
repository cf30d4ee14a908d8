Imports System.Net
Imports System.Net.Http

''' <summary>
''' A signed-in (or not) user of the served page, with their own cookie jar.
''' </summary>
Public Class Page
    Private Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")
    Private ReadOnly client As HttpClient

    Public Sub New(Optional ByVal userCode As String = "U1")
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri(BaseUrl)}
        If userCode <> "" Then Get_("SignIn.ashx?UserCode=" & userCode)
    End Sub

    Private Function Get_(ByVal url As String) As String
        Return client.GetStringAsync(url).Result
    End Function

    ''' <summary>
    ''' Calls the page with ReqType and the name/value pairs that follow it.
    ''' </summary>
    Public Function Ask(ByVal reqType As String, ByVal ParamArray fields() As String) As String
        Dim url As String = "PharmacyStore/PharmacyStoreAjaxRequest.aspx?ReqType=" & Uri.EscapeDataString(reqType)
        For i As Integer = 0 To fields.Length - 1 Step 2
            url &= "&" & fields(i) & "=" & Uri.EscapeDataString(fields(i + 1))
        Next
        Return Get_(url)
    End Function
End Class

Public Module Markup
    ''' <summary>
    ''' What the page writes before the searched word that it marks in a description.
    ''' </summary>
    Public Const Mark As String = "<span style='color:red'>"
End Module
