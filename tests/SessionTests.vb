Imports Xunit

' Build, host, database and session: the session check, PS_SetMHCode and SetStore.
Public Class SessionTests
    ''' <summary>
    ''' A Page built with an empty user code skips SignIn.ashx, so its cookie jar holds no session
    ''' and the request must be refused with exactly this text.
    ''' </summary>
    <Fact>
    Public Sub WithoutSignInThePageAnswersSessionExpired()
        Assert.Equal("Session Expired.", New Page("").Ask("SetStore", "MHCODE", "MH1"))
    End Sub

    <Fact>
    Public Sub SetStoreListsTheStoresOfTheGivenHospitalOnly()
        ' Uses the default user U1; NORTH STORE must be absent because only the stores of MH1 are
        ' asked for.
        Dim answer As String = New Page().Ask("SetStore", "MHCODE", "MH1")
        Assert.Contains("<option value=S1>MAIN STORE</option>", answer)
        Assert.Contains("<option value=S2>SURGICAL STORE</option>", answer)
        Assert.DoesNotContain("NORTH STORE", answer)
    End Sub

    <Fact>
    Public Sub SetStoreWithAssignedOutletsOnlyListsTheSignedInUsersStores()
        ' With AssignedOutletsOnly the same hospital gives different lists per user: U1 gets S2
        ' but not MAIN STORE, and U2 gets no store option at all.
        Dim answer As String = New Page("U1").Ask("SetStore", "MHCODE", "MH1", "AssignedOutletsOnly", "Y")
        Assert.Contains("<option value=S2>SURGICAL STORE</option>", answer)
        Assert.DoesNotContain("MAIN STORE", answer)
        Assert.DoesNotContain("<option value=S", New Page("U2").Ask("SetStore", "MHCODE", "MH1", "AssignedOutletsOnly", "Y"))
    End Sub

    <Fact>
    Public Sub PS_SetMHCodeKeepsTheCounterForLaterCalls()
        Dim user As New Page()
        ' The counter set here lives in this Page's session cookie, so the ReorderList call on the
        ' same Page must title its report with MAIN COUNTER.
        Assert.Equal("", user.Ask("PS_SetMHCode", "MH_Code", "MH1", "CounterCode", "S1", "countername", "MAIN COUNTER"))
        Dim answer As String = user.Ask("ReorderList", "min", "1", "max", "0")
        Assert.Contains("MINIMUM RE-ORDER LEVEL REPORT FOR MAIN COUNTER", answer)
        Assert.Contains("CALPOL 650 TAB", answer)
    End Sub

    <Fact>
    Public Sub AFailingHandlerIsLoggedAndAnswersNothing()
        ' Word is missing, so the handler's Word.ToUpper() throws.
        Assert.Equal("", New Page().Ask("PS_GetItemBatchesForStockAdjustment", "ItemCode", "IT1", "StoreCode", "S1", "Check", "logged"))
        ' The path climbs four folders from the test output directory to the site's App_Data, so
        ' it resolves only when the tests run from their usual build folder beside src.
        Dim log As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/App_Data/ErrorLog.txt")
        Dim logged As String = System.IO.File.ReadAllText(log)
        Assert.Contains("Method : PS_GetItemBatchesForStockAdjustment , Exception: ", logged)
        ' The extra Check=logged field must come back in the log, showing that the entry records
        ' the request's query values.
        Assert.Contains("Check=logged", logged)
    End Sub
End Class
