''' <summary>
''' The jobs of the Terms and Conditions step, driven over HTTP against the started site, then the
''' rules they rest on. Each test starts from the demo user's cart 1 on promotion 55.
''' </summary>
Public Class Step3Tests
    Implements IClassFixture(Of SiteFixture)

    Private Const Page As String = "/Obsalia/User/Step3.aspx"
    ''' <summary>
    ''' A small file whose .pdf name passes the upload type check; tests compare its text with the
    ''' saved file and with the response body.
    ''' </summary>
    Private ReadOnly Pdf As (String, String, Byte()) = ("FileUpload1", "receipt.pdf", Text.Encoding.ASCII.GetBytes("%PDF-1.4 receipt"))

    Public Sub New(site As SiteFixture)
        ' xUnit makes a new instance for each test, so this runs before every test. It resets the
        ' demo profile to cart 1 and promotion 55 and the cart's submit method to 0, undoing what
        ' earlier tests changed.
        SiteFixture.Sql("DELETE FROM Profiles WHERE UserName = 'demo'; INSERT INTO Profiles VALUES ('demo', 'CartID', '1'), ('demo', 'PromotionID', '55'); UPDATE Carts SET SubmitMethodID = 0 WHERE CartID = 1;")
        ' The upload tests check the folder's contents and which upload box shows, so files from
        ' earlier tests would change their results.
        If Directory.Exists(SiteFixture.UploadFolder) Then Directory.Delete(SiteFixture.UploadFolder, True)
    End Sub

    Private Function Opened(Optional url As String = Page) As Browser
        Dim user As New Browser()
        ' Fails the test on a redirect, so the signed-in user must pass the page's access guard.
        Assert.Equal(HttpStatusCode.OK, user.Open(url).StatusCode)
        Return user
    End Function

    ''' <summary>
    ''' Ticks the terms box (a postback that enables Submit), then submits with the method box.
    ''' </summary>
    Private Sub Submit(user As Browser, methodBox As String)
        ' This first postback names ck_Accept as the event target, so the page handles the tick
        ' alone. Only the second, built from the re-rendered form's hidden fields, carries the
        ' Submit button.
        user.PostBack("__EVENTTARGET=ck_Accept", "ck_Accept=on", methodBox & "=on")
        user.PostBack("ck_Accept=on", methodBox & "=on", "btnSubmit=Submit")
    End Sub

    <Fact>
    Public Sub OpenStep_ShowsTermsWithLeagueDatesAndSavedSelections()
        ' Submit method 2 is expected to show as CheckBox2 ticked, and the terms box is expected
        ' ticked as well.
        SiteFixture.Sql("UPDATE Carts SET SubmitMethodID = 2 WHERE CartID = 1;")
        Dim user As Browser = Opened(Page & "?slid=1")
        Assert.Matches("<title>\s*Obsalia Rebates - Terms and Conditions\s*</title>", user.Html)
        ' With slid=1, the league's dates are expected in the terms text in month/day/year form.
        Assert.Contains("between 09/01/2026 and 11/30/2026 and send your claim postmarked no later than 12/31/2026", user.Html)
        Assert.True(user.IsChecked("CheckBox2"))
        Assert.True(user.IsChecked("ck_Accept"))
    End Sub

    <Fact>
    Public Sub OpenStep_WithoutLeague_ShowsTermsUnfilled()
        ' Without slid, no league is found and the placeholders stay in the terms text.
        Assert.Contains("between {0} and {1}", Opened().Html)
    End Sub

    <Fact>
    Public Sub AccessGuard_SendsAnonymousToLoginAndUsersWithoutCartOrPromotionToDashboard()
        ' Browser(False) skips sign-in, so this visitor is anonymous.
        Dim anonymous As New Browser(False)
        anonymous.Open(Page)
        Assert.EndsWith("/Obsalia/Login.aspx", anonymous.Location)
        For Each setting As String In {"CartID", "PromotionID"}
            SiteFixture.Sql("UPDATE Profiles SET PropertyValue = '0' WHERE PropertyName = '" & setting & "';")
            ' A new Browser signs in again, so the profile is read after the change.
            Dim user As New Browser()
            user.Open(Page)
            Assert.EndsWith("/Obsalia/User/Dahsboard.aspx", user.Location)
        Next
    End Sub

    <Fact>
    Public Sub Upload_SavesDocumentAndShowsItsLink()
        Dim user As Browser = Opened()
        ' The file is posted in FileUpload1 and expected as Document 1.pdf under the demo user's
        ' folder for cart 1.
        user.PostBack(Pdf, "btnUpload=Upload")
        Assert.Equal("%PDF-1.4 receipt", File.ReadAllText(SiteFixture.UploadFolder & "Document 1.pdf"))
        Assert.True(user.Shows("lnkUpload1"))
        ' After a save, the link takes the place of the upload box.
        Assert.False(user.Shows("FileUpload1"))
    End Sub

    <Fact>
    Public Sub Upload_RejectsOtherTypesAndFilesOf2100000BytesOrMore()
        Dim user As Browser = Opened()
        user.PostBack(("FileUpload1", "receipt.exe", New Byte() {77, 90}), "btnUpload=Upload")
        Assert.Equal("Upload Error", user.Popup)
        Assert.Contains("does not have a .doc", user.Html)
        ' New Byte(2099999) holds 2,100,000 zero bytes. It is named .pdf so that only the size
        ' rule can reject it.
        user.PostBack(("FileUpload2", "receipt.pdf", New Byte(2099999) {}), "btnUpload=Upload")
        Assert.Contains("exceeds the 2 MB size limit", user.Html)
        ' Neither rejected file may be written: the folder is either absent or empty.
        Assert.False(Directory.Exists(SiteFixture.UploadFolder) AndAlso Directory.GetFiles(SiteFixture.UploadFolder).Any())
    End Sub

    <Fact>
    Public Sub Delete_RemovesDocumentAndShowsUploadBoxAgain()
        Dim user As Browser = Opened()
        user.PostBack(Pdf, "btnUpload=Upload")
        ' An image button posts its click as name.x and name.y coordinates, which is how the page
        ' sees the delete click.
        user.PostBack("btnDeleteUpload1.x=5", "btnDeleteUpload1.y=5")
        Assert.False(File.Exists(SiteFixture.UploadFolder & "Document 1.pdf"))
        Assert.True(user.Shows("FileUpload1"))
        Assert.False(user.Shows("lnkUpload1"))
    End Sub

    <Fact>
    Public Sub View_SendsTheDocumentBack()
        Dim user As Browser = Opened()
        user.PostBack(Pdf, "btnUpload=Upload")
        ' lnkUpload1 posts back as its event target. The response is expected to be the file
        ' itself, typed by its .pdf name.
        user.PostBack("__EVENTTARGET=lnkUpload1")
        Assert.Equal("application/pdf", user.Response.Content.Headers.ContentType.MediaType)
        Assert.Equal("%PDF-1.4 receipt", user.Html)
    End Sub

    <Fact>
    Public Sub ViewAndDelete_FindTheDocumentOfALoginNameWithAnApostrophe()
        ' The doubled quote is SQL escaping, so the profile rows belong to the user name o'neil.
        SiteFixture.Sql("DELETE FROM Profiles WHERE UserName = 'o''neil'; INSERT INTO Profiles VALUES ('o''neil', 'CartID', '1'), ('o''neil', 'PromotionID', '55');")
        Dim user As New Browser(True, "o'neil")
        user.Open(Page)
        user.PostBack(Pdf, "btnUpload=Upload")
        user.PostBack("__EVENTTARGET=lnkUpload1")
        Assert.Equal("%PDF-1.4 receipt", user.Html)
        user.Open(Page)
        user.PostBack("btnDeleteUpload1.x=5", "btnDeleteUpload1.y=5")
        ' The path is written out because UploadFolder names the demo user's folder.
        Assert.False(File.Exists("/tmp/obsalia/Uploads/Obsalia/o'neil/1/Document 1.pdf"))
    End Sub

    <Fact>
    Public Sub Accept_EnablesAndDisablesSubmit()
        Dim user As Browser = Opened()
        ' Until the terms box is ticked, Submit renders disabled with the Off style.
        Assert.Contains("disabled=""disabled"" id=""btnSubmit"" class=""michButton-Off""", user.Html)
        user.PostBack("__EVENTTARGET=ck_Accept", "ck_Accept=on")
        Assert.Contains("id=""btnSubmit"" class=""michButton""", user.Html)
        ' Leaving out ck_Accept=on unticks the box, just as a browser sends nothing for an
        ' unchecked box.
        user.PostBack("__EVENTTARGET=ck_Accept")
        Assert.Contains("disabled=""disabled"" id=""btnSubmit"" class=""michButton-Off""", user.Html)
    End Sub

    <Fact>
    Public Sub Submit_RecordsClaimSendsConfirmationAndClearsPromotion()
        ' The submission is found again below by tbid=2, slid=1 and rbc=R42 from this query
        ' string.
        Dim user As Browser = Opened(Page & "?scr=1&tbid=2&slid=1&rbc=R42")
        Dim mail As String = SiteFixture.MailsSentBy(Sub() Submit(user, "CheckBox3"))
        ' Choosing CheckBox3 leads to checkbox=2 in the redirect and to the Mail submission type
        ' in the email.
        Assert.EndsWith("/Obsalia/EmailTracking.aspx?imageid=spacer.gif&tracktype=1&checkbox=2", user.Location)
        Dim submissionID As String = SiteFixture.Sql("SELECT MAX(SubmissionID) FROM Submissions WHERE CartID = 1 AND TireBrandID = 2 AND SoccerLeagueID = 1 AND RebateCode = 'R42';")
        ' The new SubmissionID must be stored in the profile. MAX picks this test's row when
        ' earlier tests added others for cart 1.
        Assert.Equal(submissionID, SiteFixture.Sql("SELECT PropertyValue FROM Profiles WHERE PropertyName = 'SubmissionID';"))
        Assert.Contains("To: demo@obsalia.example", mail)
        Assert.Contains("Dear Dana Demo,", mail)
        Assert.Contains("submission ID is <b>" & submissionID & "</b>", mail)
        Assert.Contains("Vehicle: 2021 Nordvik Ranger Sport", mail)
        Assert.Contains("Tires: Obsalia TrailGrip 215/60R16", mail)
        Assert.Contains("Submission type: Mail", mail)
        Assert.Contains("<b>Soccer League Name:</b> Springfield Youth Soccer<br />Rebate Code: R42", mail)
        user.Open(Page)
        ' After a submission, opening the step again sends the user to the dashboard.
        Assert.EndsWith("/Obsalia/User/Dahsboard.aspx", user.Location)
    End Sub

    <Fact>
    Public Sub Submit_WantsAMethodAndADocumentForOnline()
        Dim user As Browser = Opened()
        ' NoBox matches no check box, so no method is posted and validation reports one error.
        Submit(user, "NoBox")
        Assert.Equal("Validation Error", user.Popup)
        Assert.Contains("1 error(s) found.", user.Html)
        Assert.Contains("is a required selection", user.Html)
        Submit(user, "CheckBox1")
        ' Online (CheckBox1) also needs an uploaded document. The text is matched as the page
        ' writes it.
        Assert.Contains("Al least one document must be uploaded", user.Html)
        ' The upload postback keeps CheckBox1 and ck_Accept ticked, so the following Submit is
        ' accepted.
        user.PostBack(Pdf, "CheckBox1=on", "ck_Accept=on", "btnUpload=Upload")
        user.PostBack("CheckBox1=on", "ck_Accept=on", "btnSubmit=Submit")
        Assert.EndsWith("checkbox=1", user.Location)
    End Sub

    <Fact>
    Public Sub Submit_OfAMissingCart_ShowsSavePopupAndSendsErrorEmail()
        ' No cart 999 exists, so SaveData updates no row and sets SaveCartID to -1. The page is
        ' expected to show the Save Page Data popup and email the error.
        SiteFixture.Sql("UPDATE Profiles SET PropertyValue = '999' WHERE PropertyName = 'CartID';")
        Dim user As Browser = Opened()
        Dim mail As String = SiteFixture.MailsSentBy(Sub() Submit(user, "CheckBox3"))
        Assert.Equal("Save Page Data", user.Popup)
        Assert.Contains("To: errors@obsalia.example", mail)
        Assert.Contains("Stored procedure returned -1.", mail)
    End Sub

    <Fact>
    Public Sub Submit_OnOtherPromotion_LeavesSoccerInfoOut()
        ' Promotion 56 and cart 2 give a cart with no soccer league. The CASE sets every CartID
        ' property to 2 and any other profile property to 56.
        SiteFixture.Sql("INSERT OR REPLACE INTO Promotions VALUES (56, '56', 'Plain terms.'); INSERT OR REPLACE INTO Carts (CartID, UserID, PromotionID) VALUES (2, 1, 56); " &
                        "UPDATE Profiles SET PropertyValue = CASE PropertyName WHEN 'CartID' THEN '2' ELSE '56' END;")
        Dim user As Browser = Opened()
        Dim mail As String = SiteFixture.MailsSentBy(Sub() Submit(user, "CheckBox2"))
        ' CheckBox2 gives the Fax submission type.
        Assert.Contains("Submission type: Fax", mail)
        Assert.DoesNotContain("Soccer League Name", mail)
    End Sub

    <Fact>
    Public Sub PageError_SendsErrorEmailNamingThePage()
        ' slid=abc cannot become an integer. The error email is expected to name the page as
        ' Diagnostics.PageName gives it, with "~/Obsalia/User/Step3.aspx" trimmed to
        ' "Obsalia/User/Step3.aspx".
        Dim mail As String = SiteFixture.MailsSentBy(Sub() Call New Browser().Open(Page & "?slid=abc"))
        Assert.Contains("Subject: Error on Obsalia/User/Step3.aspx", mail)
        Assert.Contains("InvalidCastException", mail)
    End Sub
End Class
