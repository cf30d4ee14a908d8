' Handles requests to the PharmacyStore AJAX page by extending the
' PharmacyStore_PharmacyStoreAjaxRequest page class with page setup: the first instance records
' the page's markup and code-behind files as shared dependencies, and each construction sets a
' long script timeout. Initialization then attaches those dependencies, applies culture and turns
' on request validation before the base class processes the request.
Option Strict Off

Namespace ASP
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class pharmacystore_pharmacystoreajaxrequest_aspx
        Inherits Global.PharmacyStore_PharmacyStoreAjaxRequest

        Private Shared __initialized As Boolean
        Private Shared __fileDependencies As Object

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/PharmacyStore/PharmacyStoreAjaxRequest.aspx"
            ' Because the flag is shared, only the first instance builds the dependency list and
            ' later instances reuse the same __fileDependencies.
            If Not __initialized Then
                Dim dependencies(1) As String
                dependencies(0) = "~/PharmacyStore/PharmacyStoreAjaxRequest.aspx"
                dependencies(1) = "~/PharmacyStore/PharmacyStoreAjaxRequest.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is in seconds, so 30000000 allows about 347 days.
            Me.Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                ' Returning False stops page event handlers from being wired up automatically by
                ' their names.
                Return False
            End Get
        End Property

        <System.Diagnostics.DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As pharmacystore_pharmacystoreajaxrequest_aspx)
            Me.InitializeCulture()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            ' Request collections are checked for potentially dangerous input when they are first
            ' read.
            Me.Request.ValidateInput()
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 5381
        End Function

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
