' Code-behind for the third step of a submission flow, in which a signed-in user accepts terms,
' picks online, fax or mail delivery, uploads up to three supporting documents and submits. The
' page implements two view interfaces and creates one presenter for each at Init. It calls
' presenter methods, and results come back through the write-only interface properties into fields
' such as _userProfile, _saveCartID, _submissionResult and SoccerLeagueDetails, which later steps
' read. Cart, promotion, user and unique IDs are cached in ViewState so they survive postbacks.
' Uploads live in a folder per login name and cart under a configured root, and paths are resolved
' through IsInsideUploadRoot before files are saved, served or deleted. Submitting runs validate,
' save, submit, email, profile update and redirect, in that order.
Imports System.IO
Imports System.Collections.Specialized
Imports System.Configuration
Imports System.Net.Mail
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text
Imports MinoLix.Web.BusinessObjects
Imports MinoLix.Web.Presenters
Imports MinoLix.Web.Views

Partial Class Obsalia_User_Step3
    Inherits MinoLix.Web.UI.BasePage
    Implements MinoLix.Web.Views.IMembershipView, MinoLix.Web.Views.IStep3View

#Region "Private Members"
    ''' <summary>
    ''' Sentinel for a failed save. Each request builds a new page object, so this starts at -1 on
    ''' every postback, and only the SaveCartID setter changes it. btnSubmit_Click reads it right
    ''' after SavePageData, and -1 there means the save failed.
    ''' </summary>
    Private _saveCartID As Integer = -1

    ''' <summary>
    ''' Root directory for all upload files.
    ''' </summary>
    Private _uploadRootDirectory As String = ConfigurationManager.AppSettings("UploadPath") + "Obsalia\"

    ''' <summary>
    ''' Reference to memebership presenter.
    ''' </summary>
    Private membershipPresenter As MembershipPresenter

    ''' <summary>
    ''' Reference to step presenter.
    ''' </summary>
    Private step3Presenter As Step3Presenter

    ''' <summary>
    ''' Reference to UserProfile information.
    ''' </summary>
    Private _userProfile As UserInformation

    Private _isExistingUser As Boolean

    ''' <summary>
    ''' Stores submission result from step 3.
    ''' </summary>
    Private _submissionResult As SubmissionInformation
#End Region

#Region "Protected Members"
    ''' <summary>
    ''' A Nothing value is ignored, so an earlier profile stays in place. Setting UserID also writes
    ''' it to ViewState, which is why later postbacks know the user without loading the profile
    ''' again.
    ''' </summary>
    WriteOnly Property LoginUserInformation As UserInformation Implements IMembershipView.LoginUserInformation
        Set(value As UserInformation)
            If value IsNot Nothing Then
                _userProfile = value
                Me.UserID = value.UserID
            End If
        End Set
    End Property

    ''' <summary>
    ''' The interface requires this property, but the page has no use for the login result and
    ''' discards it.
    ''' </summary>
    WriteOnly Property LoginResult As UserLogin Implements IMembershipView.LoginResult
        Set(value As UserLogin)
            'do nothing
        End Set
    End Property

    WriteOnly Property IsExistingUser As Boolean Implements IMembershipView.IsExistingUser
        Set(value As Boolean)
            _isExistingUser = value
        End Set
    End Property

    WriteOnly Property GetTermsAndConditions As WebsiteInformation Implements IStep3View.GetTermsAndConditions
        Set(value As WebsiteInformation)
            ' The terms text may be a format template. When it contains "{0}", the league is
            ' loaded from the "slid" query value and its start, end and postmark dates fill {0},
            ' {1} and {2}. For example, "Valid {0} to {1}, postmark by {2}" becomes "Valid
            ' 03/01/2024 to 05/31/2024, postmark by 06/15/2024". If no league is found, the raw
            ' template is shown with its placeholders still in it.
            If value.TermsAndConditions.Contains("{0}") Then
                ' This call is expected to fill SoccerLeagueDetails through the view interface,
                ' and the next line reads that property.
                step3Presenter.GetSoccerLeagueDetails(Request.QueryString("slid"))
                If Not SoccerLeagueDetails Is Nothing Then
                    ' The "/" in the custom format is the culture's date separator. Any
                    ' placeholder above {2} in the template would make String.Format throw a
                    ' FormatException.
                    lblInternetText.Text = String.Format(value.TermsAndConditions, SoccerLeagueDetails.LeagueStartDate.ToString("MM/dd/yyyy"), SoccerLeagueDetails.LeagueEndDate.ToString("MM/dd/yyyy"), SoccerLeagueDetails.PostmarkDate.ToString("MM/dd/yyyy"))
                Else
                    lblInternetText.Text = value.TermsAndConditions
                End If
            Else
                lblInternetText.Text = value.TermsAndConditions
            End If
        End Set
    End Property

    ''' <summary>
    ''' The value is stored in UniqueIdentifierID and so is kept in ViewState across postbacks.
    ''' </summary>
    WriteOnly Property LoginUserUID As Integer Implements IMembershipView.LoginUserUID
        Set(value As Integer)
            Me.UniqueIdentifierID = value
        End Set
    End Property

    ''' <summary>
    ''' The presenter reports the save result here, and btnSubmit_Click compares it with -1.
    ''' </summary>
    WriteOnly Property SaveCartID As Integer Implements IStep3View.SaveCartID
        Set(value As Integer)
            _saveCartID = value
        End Set
    End Property

    WriteOnly Property SavedData As Step3Values Implements IStep3View.SavedData
        Set(value As Step3Values)
            ' Saved selections are restored only when both the cart and the submit method are
            ' positive. A cart saved with no method (0) leaves the page in its default state.
            If value.CartID > 0 AndAlso value.SubmitMethodID > 0 Then
                DisplaySavedSelections(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Filled by the presenter during SubmitReward. btnSubmit_Click and SendSubmissionEmail read it
    ''' later in the same request without checking for Nothing.
    ''' </summary>
    WriteOnly Property SubmissionResult As SubmissionInformation Implements IStep3View.SubmissionResult
        Set(value As SubmissionInformation)
            _submissionResult = value
        End Set
    End Property

    ''' <summary>
    ''' An auto-property that is not kept in ViewState, so it is only valid within the request that
    ''' loaded it.
    ''' </summary>
    Property SoccerLeagueDetails As SoccerLeague Implements IStep3View.SoccerLeagueDetails
#End Region

#Region "Properties"
    Private _userID As String
    Public Property UserID() As String
        Get
            ' VB string equality treats Nothing and "" as equal, so an unset field and an empty
            ' one both fall back to the ViewState copy.
            If _userID = "" Then
                _userID = Me.ViewState("UserID")
            End If
            Return _userID
        End Get
        Set(value As String)
            _userID = value
            ' Writing to ViewState as well as the field keeps the value across postbacks, and the
            ' getter reloads it from there.
            Me.ViewState("UserID") = value
        End Set
    End Property

    Private _cartID As Integer
    Public Property CartID() As Integer
        Get
            ' Comparing an Integer with Nothing tests for 0. A stored 0 is re-read on every call,
            ' and a missing ViewState key converts to 0.
            If _cartID = Nothing Then
                _cartID = Me.ViewState("CartID")
            End If
            Return _cartID
        End Get
        Set(value As Integer)
            _cartID = value
            Me.ViewState("CartID") = value
        End Set
    End Property

    Private _uniqueIdentifierID As Integer
    Public Property UniqueIdentifierID As Integer
        Get
            ' Same lazy ViewState fallback as CartID, and 0 is treated as unset.
            If _uniqueIdentifierID = Nothing Then
                _uniqueIdentifierID = Me.ViewState("UniqueIdentifierID")
            End If
            Return _uniqueIdentifierID
        End Get
        Set(value As Integer)
            _uniqueIdentifierID = value
            Me.ViewState("UniqueIdentifierID") = value
        End Set
    End Property


    Private _promotionID As Integer
    Public Property PromotionID As Integer
        Get
            ' Same pattern. Once btnSubmit_Click sets Profile.PromotionID to Nothing, Load sees 0
            ' and sends the user to the dashboard.
            If _promotionID = Nothing Then
                _promotionID = Me.ViewState("PromotionID")
            End If
            Return _promotionID
        End Get
        Set(value As Integer)
            _promotionID = value
            Me.ViewState("PromotionID") = value
        End Set
    End Property
#End Region

#Region "Page Events"
    Protected Sub Obsalia_User_Step3_Error(sender As Object, e As System.EventArgs) Handles Me.Error
        ' The error is reported but not cleared here, so the usual ASP.NET error handling still
        ' runs after the email is sent.
        Dim objErr As Exception = Server.GetLastError()

        'send error email
        Diagnostics.CurrentContext.PageName = "Obsalia/User/Step3.aspx"
        Diagnostics.CurrentContext.SendErrorEmail(objErr)
    End Sub

    ''' <summary>
    ''' Instantiate classes needed for this page.
    ''' </summary>
    ''' <remarks>Since init occurs first in the events process, instantiate all classes needed for this page.</remarks>
    Protected Sub Obsalia_User_Step3_Init(sender As Object, e As EventArgs) Handles Me.Init
        ' Both presenters must exist before Load and the control event handlers run, and so must
        ' be created here. The GetTermsAndConditions setter also calls step3Presenter.
        membershipPresenter = New MembershipPresenter(Me)
        step3Presenter = New Step3Presenter(Me)
    End Sub

    ''' <summary>
    ''' Initial page load.
    ''' </summary>
    Protected Sub Obsalia_User_Step3_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        'add page title
        Page.Title = Server.UrlDecode(ConfigurationManager.AppSettings("WebSiteName")) & "Terms and Conditions"


        'only authenticated users can access page
        If Request.IsAuthenticated Then

            lnkPrinterFriendly.NavigateUrl = "~/Obsalia/User/TermsPrint.aspx"

            'get data from profile
            If Profile.CartID > 0 Then
                ' The cart comes from the user profile. With no cart, Response.Redirect(url) ends
                ' the response at once, so the code after it does not run.
                CartID = Profile.CartID
            Else
                HttpContext.Current.Response.Redirect("~/Obsalia/User/Dahsboard.aspx")
            End If

            'get data from profile
            If Profile.PromotionID > 0 Then
                ' A promotion ID is required just as a cart is, and its absence also ends the
                ' request with a redirect to the dashboard.
                PromotionID = Profile.PromotionID
            Else
                HttpContext.Current.Response.Redirect("~/Obsalia/User/Dahsboard.aspx")
            End If

            If Page.IsPostBack Then
                'dont load on page post backs.
            Else
                ' Data loads only on the first request. On postbacks, control state and the cached
                ' IDs come from ViewState.
                LoadPageData()
            End If
        Else
            ' A redirect with False does not abort the thread. CompleteRequest then skips the
            ' remaining pipeline events.
            HttpContext.Current.Response.Redirect("~/Obsalia/Login.aspx", False)
            HttpContext.Current.ApplicationInstance.CompleteRequest()
        End If
    End Sub

    ''' <summary>
    ''' File uploads.
    ''' </summary>
    Protected Sub btnUpload_Click(sender As Object, e As System.EventArgs) Handles btnUpload.Click

        'upload one
        FileUpload(1, FileUpload1, lnkUpload1, btnDeleteUpload1, UploadStatusLabel1)

        'upload second
        FileUpload(2, FileUpload2, lnkUpload2, btnDeleteUpload2, UploadStatusLabel2)

        'upload third
        FileUpload(3, FileUpload3, lnkUpload3, btnDeleteUpload3, UploadStatusLabel3)

        'refresh the upload buttons
        LoadFilesForRebate()

    End Sub

    ''' <summary>
    ''' Accept terms and conditions.
    ''' </summary>
    Protected Sub ck_Accept_CheckedChanged(sender As Object, e As EventArgs) Handles ck_Accept.CheckedChanged
        ' The button's enabled state and CSS class always change together, so a disabled button is
        ' also styled as off.
        If ck_Accept.Checked Then
            btnSubmit.CssClass = "michButton"
            btnSubmit.Enabled = True
        Else
            btnSubmit.CssClass = "michButton-Off"
            btnSubmit.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Submit the page data.
    ''' </summary>
    Protected Sub btnSubmit_Click(sender As Object, e As System.EventArgs) Handles btnSubmit.Click

        'validate data
        If ValidatePageData() Then

            'save the page data
            SavePageData()

            'submit the reward
            If _saveCartID = -1 Then
                ' Only an error email and a popup result; the submission step is skipped.
                'send error email
                Diagnostics.CurrentContext.SendErrorEmail(New Exception("Stored procedure returned -1."))
                ' When the save fails, the reward is not submitted. The user sees an error popup
                ' and an error email is sent.
                ModalPopup.ShowPopup(GenericPopup.PopUpButton.OK, GenericPopup.PopUpIcon.Error, GenericPopup.PopUpWidth.Small, "Save Page Data", "An error occurred while attempting to save the page data.", String.Empty, String.Empty)
            Else
                ' SubmitReward fills _submissionResult through the SubmissionResult setter, and
                ' the next line reads it.
                SubmitReward()

                ' SubmitReward first sets SubmissionID to -1, so a -1 that is still there here
                ' means the submission failed.
                If _submissionResult.SubmissionID = -1 Then
                    'send error email
                    Diagnostics.CurrentContext.SendErrorEmail(New Exception("Stored procedure returned -1."))
                    ModalPopup.ShowPopup(GenericPopup.PopUpButton.OK, GenericPopup.PopUpIcon.Error, GenericPopup.PopUpWidth.Small, "Submit Reward", "An error occurred while attempting to submit the reward.", String.Empty, String.Empty)
                Else
                    ' The email goes out before the profile is updated. An exception while sending
                    ' would leave the profile unchanged.
                    SendSubmissionEmail()
                    Profile.SubmissionID = _submissionResult.SubmissionID
                    Profile.CartID = CartID
                    ' Clearing the promotion makes the next Load of this page redirect to the
                    ' dashboard, because PromotionID is no longer above 0.
                    Profile.PromotionID = Nothing
                    Profile.Save()

                    'determine which checkboxes applies. if check box 3 is clicked it needes to go to a redirect page.
                    If CheckBox1.Checked Then
                        ' The checkboxes are tested in order, so when several are checked the
                        ' online box wins. Fax and mail both map to checkbox=2.
                        HttpContext.Current.Response.Redirect("~/Obsalia/EmailTracking.aspx?imageid=" & "spacer.gif" & "&tracktype=1&checkbox=1", False)
                    ElseIf CheckBox2.Checked OrElse CheckBox3.Checked Then
                        HttpContext.Current.Response.Redirect("~/Obsalia/EmailTracking.aspx?imageid=" & "spacer.gif" & "&tracktype=1&checkbox=2", False)
                    End If


                    ' This ends the request after the redirect queued above. Validation guarantees
                    ' that one checkbox is checked, so one of the redirects has always been issued
                    ' by this point.
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Handles delete button click 1.
    ''' </summary>
    Protected Sub btnDeleteUpload1_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnDeleteUpload1.Click

        'verify this button is visible, and a file is uploaded
        If lnkUpload1.Visible AndAlso lnkUpload1.CommandArgument IsNot String.Empty Then

            'delete the file
            DeleteUploadedFile(lnkUpload1.CommandArgument)

        End If
    End Sub

    ''' <summary>
    ''' Handles delete button click 2.
    ''' </summary>
    Protected Sub btnDeleteUpload2_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnDeleteUpload2.Click

        'verify this button is visible, and a file is uploaded
        If lnkUpload2.Visible AndAlso lnkUpload2.CommandArgument IsNot String.Empty Then

            'delete the file
            DeleteUploadedFile(lnkUpload2.CommandArgument)

        End If
    End Sub

    ''' <summary>
    ''' Handles delete button click 3.
    ''' </summary>
    Protected Sub btnDeleteUpload3_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnDeleteUpload3.Click

        'verify this button is visible, and a file is uploaded
        If lnkUpload3.Visible AndAlso lnkUpload3.CommandArgument IsNot String.Empty Then

            'delete the file
            DeleteUploadedFile(lnkUpload3.CommandArgument)

        End If
    End Sub

    ''' <summary>
    ''' Opens a file to view.
    ''' </summary>
    Protected Sub accessFile(ByVal sender As Object, ByVal e As EventArgs)

        ' This handler is not bound in this file, so the sender is assumed to be a LinkButton, and
        ' CType throws InvalidCastException if it is not. CommandArgument holds the full path set
        ' by LoadFilesForRebate.
        Dim lnkSender As LinkButton = CType(sender, LinkButton)

        'get file name
        Dim fullFileName As String = lnkSender.CommandArgument

        'write file out to response
        If IsInsideUploadRoot(fullFileName) Then
            ' Only paths that resolve beneath the upload root are written to the response. Any
            ' other path writes nothing.
            FileAccess.WriteFileToResponse(fullFileName)
        End If

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Validates user data entered.
    ''' </summary>
    Protected Function ValidatePageData() As Boolean

        ' At most one error can be counted. The first check needs no box checked and the second
        ' needs CheckBox1 checked, so both can never fail together.
        Dim errorCount As Integer = 0
        ' The message is built without its count, and the count is prefixed when the popup is
        ' shown, giving for example "1 error(s) found.".
        Dim errorMessage As New StringBuilder(" error(s) found.<br />Please correct the following item(s) and try again:<br /><hr />")
        Dim isValid As Boolean

        'at least one check box must be selected
        If Not CheckBox1.Checked AndAlso Not CheckBox2.Checked AndAlso Not CheckBox3.Checked Then
            errorMessage.Append("'Online', 'Fax', or 'Mail'").Append(" is a required selection.<br />")
            errorCount += 1
        End If

        If CheckBox1.Checked Then
            ' A visible link means LoadFilesForRebate found a file for that slot. So the online
            ' method needs at least one existing upload.
            If Not lnkUpload1.Visible And Not lnkUpload2.Visible And Not lnkUpload3.Visible Then
                errorMessage.Append("Al least one document must be uploaded if Online method is selected.")
                errorCount += 1
            End If
        End If

        If errorCount > 0 Then
            ModalPopup.ShowPopup(GenericPopup.PopUpButton.OK, GenericPopup.PopUpIcon.Error, GenericPopup.PopUpWidth.Small, "Validation Error", errorCount.ToString() & errorMessage.ToString(), String.Empty, String.Empty)
            isValid = False
        Else
            isValid = True
        End If

        Return isValid

    End Function

    ''' <summary>
    ''' Load existing page data.
    ''' </summary>
    Protected Sub LoadPageData()

        'trace
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType().Name, "LoadPageData", String.Empty)

        'get user profile
        Dim oUserLogin As New UserLogin() With {.LoginName = Page.User.Identity.Name, .LoginStatus = UserLogin.Status.LoginSuccess}
        ' This should fill _userProfile and UserID through the LoginUserInformation setter.
        membershipPresenter.GetExistingUserInformation(oUserLogin)

        'get terms and conditions
        step3Presenter.GetTermsAndConditions(PromotionID)

        'get the soccer league info
        step3Presenter.GetSoccerLeagueDetails(Request.QueryString("slid"))
        'get the saved cart data
        step3Presenter.LoadSavedData(CartID)

        ' DisplaySavedSelections may already have called this. Every call resets all three slots
        ' before it marks the files it finds, so a second call gives the same result.
        LoadFilesForRebate()

    End Sub

    ''' <summary>
    ''' Saves the page data.
    ''' </summary>
    ''' <remarks>Typically called while paging back and forth.</remarks>
    Protected Sub SavePageData()

        'trace
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType().Name, "SavePageData", String.Empty)

        'build the object with the values
        Dim step3 As New Step3Values()
        ' This object is sent to the presenter, which reports the result through SaveCartID.
        With step3
            .CartID = CartID
            .UserID = Me.UserID
            ' The first checked box decides the method: online 1, fax 2, mail 3. When none is
            ' checked, SubmitMethodID keeps its default, although validation blocks that case
            ' before this runs.
            If CheckBox1.Checked Then
                .SubmitMethodID = 1
            ElseIf CheckBox2.Checked Then
                .SubmitMethodID = 2
            ElseIf CheckBox3.Checked Then
                .SubmitMethodID = 3
            End If

            ' A slot's full path is saved only when its link is visible and holds a path. Every
            ' other case saves an empty string. The same rule applies to slots 2 and 3.
            If lnkUpload1.Visible Then
                If lnkUpload1.CommandArgument IsNot String.Empty Then
                    .UploadDocument1 = lnkUpload1.CommandArgument
                Else
                    .UploadDocument1 = String.Empty
                End If
            Else
                .UploadDocument1 = String.Empty
            End If

            If lnkUpload2.Visible Then
                If lnkUpload2.CommandArgument IsNot String.Empty Then
                    .UploadDocument2 = lnkUpload2.CommandArgument
                Else
                    .UploadDocument2 = String.Empty
                End If
            Else
                .UploadDocument2 = String.Empty
            End If

            If lnkUpload3.Visible Then
                If lnkUpload3.CommandArgument IsNot String.Empty Then
                    .UploadDocument3 = lnkUpload3.CommandArgument
                Else
                    .UploadDocument3 = String.Empty
                End If
            Else
                .UploadDocument3 = String.Empty
            End If

            ' The login name is recorded as the creator.
            .CreateUser = Page.User.Identity.Name

        End With

        'save the data
        step3Presenter.SaveData(step3)

    End Sub

    ''' <summary>
    ''' Submits the reward.
    ''' </summary>
    Protected Sub SubmitReward()

        'trace
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType().Name, "SubmitReward", String.Empty)

        'see if admin user is submitting
        Dim isUserOverridden As Boolean = False
        ' A missing session value, or one TryParse cannot read such as "yes", leaves the flag
        ' False. Both "True" and "true" parse as True.
        If Session("useroverridden") IsNot Nothing Then
            Boolean.TryParse(Session("useroverridden").ToString(), isUserOverridden)
        End If

        'build the object with the values
        Dim step3 As New Step3Values()
        With step3
            .CartID = CartID
            .UserID = Me.UserID
            ' This sets the -1 sentinel that btnSubmit_Click checks after the presenter has run.
            .SubmissionID = -1
            .CreateUser = Page.User.Identity.Name
        End With

        'save the data via presenter
        If Request.QueryString("scr") = "1" Then
            ' When "scr" is "1", the tbid, slid and rbc query values are passed through. Otherwise
            ' the fixed values 1, 0 and an empty string are used.
            step3Presenter.SaveSubmission(step3, AppGlobal.SubmissionMethod.Website, isUserOverridden, Request.QueryString("tbid"), Request.QueryString("slid"), Request.QueryString("rbc"))
        Else
            step3Presenter.SaveSubmission(step3, AppGlobal.SubmissionMethod.Website, isUserOverridden, 1, 0, String.Empty)

        End If

    End Sub

    ''' <summary>
    ''' Displays saved user selection.
    ''' </summary>
    Protected Sub DisplaySavedSelections(selections As Step3Values)

        'Autocheck accept terms
        ck_Accept.Checked = True

        ' Only methods 1 to 3 are mapped. Any other value leaves all three boxes unchecked.
        Select Case selections.SubmitMethodID
            Case 1
                CheckBox1.Checked = True
            Case 2
                CheckBox2.Checked = True
            Case 3
                CheckBox3.Checked = True
        End Select

        ' This shows the uploaded files for the restored cart.
        LoadFilesForRebate()

    End Sub


    ''' <summary>
    ''' Upload files.
    ''' </summary>
    Protected Sub FileUpload(docNumber As Integer, ByVal fileUpload As System.Web.UI.WebControls.FileUpload, ByVal lnkUpload As System.Web.UI.WebControls.LinkButton, ByVal btnDelete As System.Web.UI.WebControls.ImageButton, ByVal statusLabel As System.Web.UI.WebControls.Label)

        'handle files
        If fileUpload.HasFile Then
            ' The extension is taken from the HTML-encoded name and lowercased, so "Scan.PDF"
            ' passes as ".pdf".
            Dim filename As String = Server.HtmlEncode(fileUpload.FileName)
            Dim extension As String = Path.GetExtension(filename).ToLower()
            If extension = ".jpeg" Or extension = ".doc" Or extension = ".pdf" Or extension = ".docx" Or extension = ".jpg" _
            Or extension = ".tif" Or extension = ".xls" Or extension = ".xlsx" Or extension = ".wps" Then

                Dim vFileSize As Integer = fileUpload.PostedFile.ContentLength
                ' The limit is 2,100,000 bytes, which the error message calls 2 MB. A file of
                ' exactly that size is rejected.
                If vFileSize < 2100000 Then

                    ' Files go in a folder named by login name and cart ID, for example "user1\42"
                    ' under the root.
                    Dim saveDirectory As String = Page.User.Identity.Name & "\" & CartID
                    ' The stored name drops the user's file name and keeps the original extension
                    ' without lowercasing it. Uploading "receipt.PDF" into slot 2 gives "Document
                    ' 2.PDF".
                    Dim saveFileName As String = ("Document " + docNumber.ToString()) & Path.GetExtension(fileUpload.FileName)

                    ' The path is checked before anything touches the disk. A path that resolves
                    ' outside the root ends the upload silently, with no popup.
                    If Not IsInsideUploadRoot(_uploadRootDirectory & saveDirectory & "\" & saveFileName) Then
                        Exit Sub
                    End If

                    ' Both branches end in the same delete-then-save. In a newly created folder
                    ' the delete loop finds nothing.
                    If Not Directory.Exists(_uploadRootDirectory & saveDirectory & "\") Then
                        Directory.CreateDirectory(_uploadRootDirectory & saveDirectory & "\")
                        Dim TargetDirInfo As New DirectoryInfo(_uploadRootDirectory & saveDirectory & "\")
                        For Each file As FileInfo In TargetDirInfo.GetFiles()
                            ' Any earlier file for this slot is removed first, whatever its
                            ' extension. Without this step, "Document 1.pdf" and "Document 1.jpg"
                            ' could both exist.
                            If file.FullName.Contains("Document " + docNumber.ToString()) Then
                                file.Delete()
                            End If
                        Next
                        fileUpload.SaveAs(_uploadRootDirectory & saveDirectory & "\" & saveFileName)
                    Else
                        Dim TargetDirInfo As New DirectoryInfo(_uploadRootDirectory & saveDirectory & "\")
                        For Each file As FileInfo In TargetDirInfo.GetFiles()
                            If file.FullName.Contains("Document " + docNumber.ToString()) Then
                                file.Delete()
                            End If
                        Next
                        fileUpload.SaveAs(_uploadRootDirectory & saveDirectory & "\" & saveFileName)
                    End If
                Else
                    ModalPopup.ShowPopup(GenericPopup.PopUpButton.OK, GenericPopup.PopUpIcon.Error, GenericPopup.PopUpWidth.Small, "Upload Error", "Tire Purchase Info was not uploaded because it exceeds the 2 MB size limit.", String.Empty, String.Empty)
                End If
            Else
                ModalPopup.ShowPopup(GenericPopup.PopUpButton.OK, GenericPopup.PopUpIcon.Error, GenericPopup.PopUpWidth.Small, "Upload Error", "Tire Purchase Info was not uploaded because it does not have a .doc, docx, .jpg, .pdf, .tif, .xls, .xlsx or .wps extension.", String.Empty, String.Empty)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Check if files exist in directory and update UI accordingly.
    ''' </summary>
    Private Sub LoadFilesForRebate()

        ' The folder is built the same way as in FileUpload, so the slots shown match the files
        ' saved for this user and cart.
        Dim saveDirectory As String = Page.User.Identity.Name & "\" & CartID
        ' When the folder is missing or outside the root, the controls are left as they were.
        If IsInsideUploadRoot(_uploadRootDirectory & saveDirectory & "\") AndAlso Directory.Exists(_uploadRootDirectory & saveDirectory & "\") Then

            'Get the files from the same folder
            Dim TargetDirInfo As New DirectoryInfo(_uploadRootDirectory & saveDirectory & "\")

            ' All three slots are reset to upload mode, and only the files actually found switch a
            ' slot back to link mode.
            FileUpload1.Visible = True
            lnkUpload1.Visible = False
            btnDeleteUpload1.Visible = False
            FileUpload2.Visible = True
            lnkUpload2.Visible = False
            btnDeleteUpload2.Visible = False
            FileUpload3.Visible = True
            lnkUpload3.Visible = False
            btnDeleteUpload3.Visible = False
            For Each file As FileInfo In TargetDirInfo.GetFiles()
                ' For example, a folder holding "Document 1.pdf" and "Document 3.jpg" shows links
                ' in slots 1 and 3 and an upload box in slot 2. When two files match one slot, the
                ' one enumerated last sets the path.
                If file.FullName.Contains("Document 1") Then
                    lnkUpload1.Visible = True
                    ' The full path kept here is what the delete, view and save code read back later.
                    lnkUpload1.CommandArgument = _uploadRootDirectory & saveDirectory & "\" & file.Name
                    btnDeleteUpload1.Visible = True
                    btnDeleteUpload1.CommandArgument = _uploadRootDirectory & saveDirectory & "\" & file.Name
                    FileUpload1.Visible = False
                End If
                If file.FullName.Contains("Document 2") Then
                    lnkUpload2.Visible = True
                    lnkUpload2.CommandArgument = _uploadRootDirectory & saveDirectory & "\" & file.Name
                    btnDeleteUpload2.Visible = True
                    btnDeleteUpload2.CommandArgument = _uploadRootDirectory & saveDirectory & "\" & file.Name
                    FileUpload2.Visible = False
                End If
                If file.FullName.Contains("Document 3") Then
                    lnkUpload3.Visible = True
                    lnkUpload3.CommandArgument = _uploadRootDirectory & saveDirectory & "\" & file.Name
                    btnDeleteUpload3.Visible = True
                    btnDeleteUpload3.CommandArgument = _uploadRootDirectory & saveDirectory & "\" & file.Name
                    FileUpload3.Visible = False
                End If
            Next

        End If

    End Sub
    ''' <summary>
    ''' Deletes an uploaded file.
    ''' </summary>
    ''' <param name="fullFileName">Full path of the file to delete.</param>
    Protected Sub DeleteUploadedFile(fullFileName As String)

        ' The file is deleted only when it exists and resolves under the root. The controls are
        ' refreshed in every case.
        Dim fi As New FileInfo(fullFileName)

        'delete the file
        If fi.Exists AndAlso IsInsideUploadRoot(fi.FullName) Then

            'delete file
            fi.Delete()

        End If

        'update the controls
        LoadFilesForRebate()

    End Sub

    ''' <summary>
    ''' Determines whether a path resolves to a location below the upload root directory.
    ''' </summary>
    Private Function IsInsideUploadRoot(fullPath As String) As Boolean
        ' Both paths are normalized with GetFullPath, so ".." segments are resolved before the
        ' comparison. For example, root "C:\Up\Sub\" with "C:\Up\Sub\..\Other\a.pdf" resolves to
        ' "C:\Up\Other\a.pdf" and the result is False.
        Dim rootPath As String = Path.GetFullPath(_uploadRootDirectory)
        If Not rootPath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            ' The trailing separator stops a sibling such as "C:\Up\SubX\file" from matching the
            ' root prefix "C:\Up\Sub".
            rootPath &= Path.DirectorySeparatorChar
        End If
        Return Path.GetFullPath(fullPath).StartsWith(rootPath, System.StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Initiates the email based on a template format.
    ''' </summary>
    Protected Sub SendSubmissionEmail()

        'trace
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType().Name, "SendSubmissionEmail", String.Empty)

        ' The profile is loaded again because _userProfile is not kept across postbacks, and
        ' LoadPageData runs only on the first request.
        Dim oUserLogin As New UserLogin() With {.LoginName = Page.User.Identity.Name, .LoginStatus = UserLogin.Status.LoginSuccess}
        membershipPresenter.GetExistingUserInformation(oUserLogin)

        'Instantiate Mail Message Objects
        Dim mailMessage As New MailMessage()
        Dim mail As New MailDefinition()
        ' This is passed as the owner control that MailDefinition.CreateMailMessage requires.
        Dim lc As New Control()
        Dim smtpClient As New SmtpClient()

        'Build Mail Message
        mailMessage.From = New MailAddress(ConfigurationManager.AppSettings("ContactUsEmail"), "Obsalia Fulfillment Center")
        ' The recipient is the profile address filled by the call above. That call must have set
        ' _userProfile, or this line fails.
        mailMessage.To.Add(New MailAddress(_userProfile.EmailAddress))
        mailMessage.Subject = "Obsalia Consumer Submission Confirmation"

        'Build mail definition
        mail.BodyFileName = "~/Obsalia/Email/Submission.htm"
        ' Each replacement key is matched literally against the template text, so a key must be
        ' spelled exactly as it appears in the template.
        mail.From = ConfigurationManager.AppSettings("ContactUsEmail")
        mail.IsBodyHtml = True
        Dim replacements As New ListDictionary()
        'map values
        replacements.Add("<% FirstName %>", _userProfile.FirstName)
        replacements.Add("<% LastName %>", _userProfile.LastName)
        replacements.Add("<% Address %>", _userProfile.Address + " " + _userProfile.ApartmentSuite)
        replacements.Add("<% City %>", _userProfile.City)
        replacements.Add("<% State %>", _userProfile.State)
        replacements.Add("<% ZipCode %>", _userProfile.Zip)
        replacements.Add("<% VehicleYear %>", _submissionResult.VehicleYear)
        replacements.Add("<% VehiclMake %>", _submissionResult.VehicleMake)
        replacements.Add("<% VehicleModel %>", _submissionResult.VehicleModel)
        replacements.Add("<% TireModel %>", _submissionResult.TireModel)
        replacements.Add("<% TireSize %>", _submissionResult.TireSize)
        replacements.Add("<% SubmissionType %>", _submissionResult.DocumentSubmitMethodType)
        replacements.Add("<% SubmissionID %>", _submissionResult.SubmissionID.ToString())
        ' The soccer block is added only for promotion number "55". For any other promotion, a "<%
        ' SoccerInfo %>" token in the template is left as it is.
        If _submissionResult.ObsaliaPromotionNumber = "55" Then
            ' When either the league name or the rebate code is present, both are inserted.
            ' Otherwise only the labels are written, with empty values.
            If Not String.IsNullOrEmpty(_submissionResult.SoccerLeagueName) Or Not String.IsNullOrEmpty(_submissionResult.SoccerRebateCode) Then
                replacements.Add("<% SoccerInfo %>", "<b>Soccer League Name:</b> " & _submissionResult.SoccerLeagueName & "<br />Rebate Code: " & _submissionResult.SoccerRebateCode)
            Else
                replacements.Add("<% SoccerInfo %>", "<b>Soccer League Name:</b> <br />Rebate Code: ")
            End If
        End If
        ' The tracking image and link URLs are built from the request's Host header, so the links
        ' point back at whichever host served this page.
        If HttpContext.Current.Request.ServerVariables("Server_Name") = "localhost" OrElse HttpContext.Current.Request.ServerVariables("Server_Name") = "www.promo-portal.example" Then
            replacements.Add("{TrackingImage}", "https://" & HttpContext.Current.Request.ServerVariables("HTTP_Host") & "/Images/ObsaliaReview256x163.jpg")
            replacements.Add("{TrackingImageHrefPath}", "http://" & HttpContext.Current.Request.ServerVariables("HTTP_Host") & "/Obsalia/TrackEmailBannerClick.aspx")
        Else
            replacements.Add("{TrackingImage}", "https://" & HttpContext.Current.Request.ServerVariables("HTTP_Host") & "/Images/ObsaliaReview256x163.jpg")
            replacements.Add("{TrackingImageHrefPath}", "http://" & HttpContext.Current.Request.ServerVariables("HTTP_Host") & "/Obsalia/TrackEmailBannerClick.aspx")
        End If

        'Create new mail message
        ' The email address serves as the recipient list for the rendered message. Only its body
        ' is used.
        Dim message As MailMessage = mail.CreateMailMessage(_userProfile.EmailAddress, replacements, lc)

        ' mailMessage.Body itself stays empty. The HTML reaches the recipient only through this
        ' alternate view, which uses the default charset because Nothing is passed.
        Dim view As AlternateView = AlternateView.CreateAlternateViewFromString(message.Body, Nothing, System.Net.Mime.MediaTypeNames.Text.Html)
        mailMessage.AlternateViews.Add(view)
        ' The parameterless SmtpClient takes its host and credentials from the application's mail
        ' settings.
        ' The client and both messages are released even when sending throws.
        Try
            smtpClient.Send(mailMessage)
        Finally
            smtpClient.Dispose()
            mailMessage.Dispose()
            message.Dispose()
        End Try


        smtpClient = Nothing
        mailMessage = Nothing

    End Sub

#End Region

End Class
