' Code-behind for a mobile rewards dashboard that lists the signed-in user's redemptions in
' gvRedemptions and lets them start, edit, delete or view the receipt of one. Init builds a
' membership presenter and a dashboard presenter with the page as their view. The first
' authenticated GET runs LoadPageData, which resolves the user's ID and unique identifier and
' loads the grid through the RedemptionInformation setter. UserID, CartID and UniqueIdentifierID
' are cached in fields and mirrored into ViewState so postbacks can reuse them. Deleting takes two
' steps: a row command opens a confirmation popup, its OK result deletes the cart item and sets
' _cartItemDeleted, and LoadComplete then reloads the grid.
Imports MinoLix.Web.Presenters
Imports MinoLix.Web.Views
Imports MinoLix.Web.UserInfo
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Security
Imports System.Web.SessionState
Imports System.Configuration
Imports MinoLix.Web.BusinessObjects

Partial Class mobile_CydeTec_rewardstatus
    Inherits MinoLix.Web.UI.BasePage
    Implements IMembershipView, IRequiresSessionState, IDashboardView

    ''' <summary>
    ''' Set only by an OK delete confirmation and read in LoadComplete. Each request gets a new page
    ''' instance that starts it at False, so it only covers the request that did the delete.
    ''' </summary>
    Dim _cartItemDeleted As Boolean = False
    Dim _pageIndexChange As Boolean = False

    ''' <summary>
    ''' Backing fields for the view properties below. Each getter falls back to ViewState when its
    ''' field still holds the default value.
    ''' </summary>
    Dim _userID As String
    Dim _cartID As Int32
    Dim _uniqueIdentifierID As Int32
    Dim _isExistingUser As Boolean
    Dim membershipPresenter As MembershipPresenter
    Dim dashboardPresenter As DashboardPresenter




    Protected Sub User_Dashboard_Error(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Error

    End Sub

    Protected Sub User_Dashboard_Init(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Init
        ' Presenters are built in Init so they exist before Load and before every control event
        ' that calls them.
        membershipPresenter = New MembershipPresenter(Me)
        dashboardPresenter = New DashboardPresenter(Me)
    End Sub

#Region "User Interface Loading"
    Protected Sub User_Dashboard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' If the app setting is missing, VB concatenation treats Nothing as empty, so the title is
        ' just Dashboard.
        Page.Title = ConfigurationManager.AppSettings.Get("CydeTecWebSiteName") & "Dashboard"
        If Not Request.IsAuthenticated Then

            ' Redirect with False does not end the request by throwing. CompleteRequest then skips
            ' the rest of the pipeline, and the If branch keeps LoadPageData from running.
            HttpContext.Current.Response.Redirect("/mobile/cydetec/Login.aspx", False)
            HttpContext.Current.ApplicationInstance.CompleteRequest()

        ElseIf Page.IsPostBack Then

        Else
            ' Data loads only on the first GET. Postbacks rely on ViewState for the IDs and on
            ' event handlers to rebind the grid.
            LoadPageData()
        End If
    End Sub

    Protected Sub User_Dashboard_LoadComplete(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LoadComplete
        If Page.IsPostBack Then
            ' Postback control events, including the popup's PopUpComplete, fire before
            ' LoadComplete. A delete done in this request is therefore seen here, and the
            ' redemptions are fetched again after it.
            If _cartItemDeleted Then
                dashboardPresenter.GetRedemptionInformation(Me.UserID, Me.UniqueIdentifierID)
            End If
        End If
    End Sub

#End Region



    Public Property UserID() As String Implements IDashboardView.UserID
        Get
            ' In VB a Nothing string equals String.Empty, so both an unset field and an empty
            ' value fall back to ViewState, which gives Nothing when the key was never stored.
            If _userID = String.Empty Then
                _userID = ViewState("UserID")
            End If
            Return _userID
        End Get
        Set(ByVal value As String)
            _userID = value
            ViewState("UserID") = value
        End Set
    End Property

    Public Property CartID() As Integer Implements IDashboardView.CartID
        Get
            ' For an Integer, comparing with Nothing means comparing with 0. A stored 0 is
            ' therefore re-read from ViewState on every get, and a missing key converts to 0.
            If _cartID = Nothing Then
                _cartID = ViewState("CartID")
            End If
            Return _cartID
        End Get
        Set(ByVal value As Integer)
            _cartID = value
            ViewState("CartID") = value
        End Set
    End Property

    Public Property UniqueIdentifierID() As Integer Implements IDashboardView.UniqueIdentifierID
        Get
            ' This uses the same zero test as CartID. LoadPageData's Select treats a 0 here as a
            ' user to sign out.
            If _uniqueIdentifierID = Nothing Then
                _uniqueIdentifierID = ViewState("UniqueIdentifierID")
            End If
            Return _uniqueIdentifierID
        End Get
        Set(ByVal value As Integer)
            _uniqueIdentifierID = value
            ViewState("UniqueIdentifierID") = value
        End Set
    End Property


#Region "Button Click"

    Protected Sub ibtnNewRedemption_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        ' Image and link buttons share one handler. Sender and args are passed as Nothing because
        ' the handler ignores them.
        lbtnNewRedemption_Click(Nothing, Nothing)
    End Sub

    Protected Sub lbtnNewRedemption_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Both profile IDs are zeroed and saved before leaving so the step pages start a new
        ' redemption rather than reopening one.
        Me.Profile.CartID = 0
        Me.Profile.SubmissionID = 0
        Me.Profile.Save()
        Response.Redirect("/mobile/cydetec/step1.aspx")
        HttpContext.Current.ApplicationInstance.CompleteRequest()
    End Sub

    Protected Sub ibtnActivate_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs)
        lbtnActivate_Click(Nothing, Nothing)
    End Sub

    Protected Sub lbtnActivate_Click(ByVal sender As Object, ByVal e As EventArgs)
        Response.Redirect("https://www.consumercardaccess.com/main/tirereward/Home")
    End Sub

    Protected Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'this button actually functions as a sign out button.
        FormsAuthentication.SignOut()
        ' Clear drops any buffered output so only the redirect goes back to the browser.
        Response.Clear()
        Response.Redirect("/mobile/cydetec/login.aspx")
    End Sub

    Protected Sub gvRedemptions_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gvRedemptions.PageIndexChanging
        If Page.User.Identity.IsAuthenticated Then
            'Retrieve the order for the new page index. 
            gvRedemptions.PageIndex = e.NewPageIndex
            ' PageIndex is set first because the refetch binds the grid through the
            ' RedemptionInformation setter, which renders whichever page is chosen at that moment.
            dashboardPresenter.GetRedemptionInformation(Me.UserID, Me.UniqueIdentifierID)
        End If

        ' The arrow image is reset on every page change, even when the user is not authenticated
        ' and the grid is left as it is.
        ibtnStatus.ImageUrl = "/images/mobile/downarrow.png"
    End Sub
#End Region

    Protected Sub gvRedemptions_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles gvRedemptions.RowCommand
        ' DataSource is not kept across postbacks, so it is normally Nothing here and the
        ' redemptions are fetched and bound again before the command is handled.
        If gvRedemptions.DataSource Is Nothing Then dashboardPresenter.GetRedemptionInformation(Me.UserID, Me.UniqueIdentifierID)

        Dim LinkButton As LinkButton
        Dim gvr As GridViewRow
        Dim hdMichBrandID As HiddenField

        If e.CommandName = "EditRedemption" Then
            LinkButton = DirectCast(e.CommandSource, LinkButton)
            gvr = DirectCast(LinkButton.NamingContainer, GridViewRow)
            hdMichBrandID = DirectCast(gvr.FindControl("hdMichBrandID"), HiddenField)
            ' CommandArgument must be numeric text; anything else makes CType throw.
            Dim _submissionID As Int32 = CType(e.CommandArgument, Int32)

            'first clear all session variables and get us on a fresh page
            AppGlobal.ClearWebsiteProfileProperties(Me.Profile)

            ' The edit path uses CartID to carry the submission ID into the step pages, after
            ' ClearWebsiteProfileProperties has reset the profile.
            Profile.CartID = _submissionID
            Profile.Save()

            ' "1", "2" and "3" pick the brand folder. Any other value, including an empty field,
            ' goes to the cydetec step 1.
            Select Case hdMichBrandID.Value
                ' The value is compared as text, so a field holding " 1" with a leading space
                ' falls to Case Else.
                Case "1"
                    HttpContext.Current.Response.Redirect("/mobile/obsalia/Step1.aspx", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
                Case "2"
                    HttpContext.Current.Response.Redirect("/mobile/CydeTec/Step1.aspx", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
                Case "3"
                    HttpContext.Current.Response.Redirect("/mobile/Dalvevio/Step1.aspx", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
                Case Else
                    HttpContext.Current.Response.Redirect("/mobile/cydetec/Step1.aspx", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
            End Select

        ElseIf e.CommandName = "DeleteRedemption" Then
            ' Nothing is deleted yet. The command name and the row argument pass through the popup
            ' and come back in PopUpComplete, which does the delete on OK.
            myModalPopup.ShowPopup(GenericPopupMobile.PopUpButton.OKCancel, GenericPopupMobile.PopUpIcon.Question, "Are you sure?", "Are you sure you want to delete this redemption?<br /><br />", "DeleteRedemption", e.CommandArgument)
        ElseIf e.CommandName = "ViewReceipt" Then
            LinkButton = DirectCast(e.CommandSource, LinkButton)
            gvr = DirectCast(LinkButton.NamingContainer, GridViewRow)
            hdMichBrandID = DirectCast(gvr.FindControl("hdMichBrandID"), HiddenField)
            Dim _submissionID As Int32 = CType(e.CommandArgument, Int32)

            'first clear all session variables and get us on a fresh page
            AppGlobal.ClearWebsiteProfileProperties(Me.Profile)

            ' Unlike editing, the receipt path stores the ID in SubmissionID and leaves CartID as
            ' the profile reset left it.
            Me.Profile.SubmissionID = _submissionID
            Me.Profile.Save()

            ' Here, values other than "1", "2" and "3" go to the Obsalia receipt page.
            Select Case hdMichBrandID.Value
                Case "1"
                    HttpContext.Current.Response.Redirect("/mobile/obsalia/User/onlinereceipt.aspx?token=1", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
                Case "2"
                    HttpContext.Current.Response.Redirect("/mobile/CydeTec/User/onlinereceipt.aspx?token=1", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
                Case "3"
                    HttpContext.Current.Response.Redirect("/mobile/Dalvevio/User/onlinereceipt.aspx?token=1", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
                Case Else
                    HttpContext.Current.Response.Redirect("/mobile/Obsalia/User/onlinereceipt.aspx?token=1", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
            End Select


        End If
    End Sub

    Protected Sub gvRedemptions_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvRedemptions.RowCreated
        ' Preventing the base control from updating the ordinary and alternating row cssclasses.
        If e.Row.RowType = System.Web.UI.WebControls.DataControlRowType.DataRow Then
            ' RowState is a flag set, so a row that is, for example, Alternate Or Selected equals
            ' neither value and keeps its existing class.
            If e.Row.RowState = System.Web.UI.WebControls.DataControlRowState.Normal Then
                e.Row.CssClass = "row"
            ElseIf e.Row.RowState = System.Web.UI.WebControls.DataControlRowState.Alternate Then
                e.Row.CssClass = "alternateRow"
            End If
        End If
    End Sub

    Protected Sub gvRedemptions_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvRedemptions.RowDataBound
        'do not make this datarowstate specific, otherwise the rows collapse

        If e.Row.RowType = System.Web.UI.WebControls.DataControlRowType.DataRow Then
            ' Each FindControl result is used without a null check, so every data row template
            ' must contain all of these controls.
            Dim lbtnEdit As LinkButton = DirectCast(e.Row.FindControl("lbtnEdit"), LinkButton)
            Dim lbtnDelete As LinkButton = DirectCast(e.Row.FindControl("lbtnDelete"), LinkButton)
            Dim lbtnViewReceipt As LinkButton = DirectCast(e.Row.FindControl("lbtnViewReceipt"), LinkButton)
            Dim lbtnViewReceipt2 As LinkButton = DirectCast(e.Row.FindControl("lbtnViewReceipt2"), LinkButton)
            Dim dvAction As HtmlGenericControl = DirectCast(e.Row.FindControl("dvAction"), HtmlGenericControl)
            Dim dvAction2 As HtmlGenericControl = DirectCast(e.Row.FindControl("dvAction2"), HtmlGenericControl)
            Dim lblSubmissionID As Label = DirectCast(e.Row.FindControl("lblSubmissionID"), Label)
            Dim info As MinoLix.Web.BusinessObjects.RedemptionInformation = DirectCast(e.Row.DataItem, MinoLix.Web.BusinessObjects.RedemptionInformation)
            ' Indicator 0 shows both action divs, disables both receipt links and blanks the
            ' submission ID label. Indicators 1 and 2 hide the action divs and leave the receipt
            ' links as the markup made them. Any other value changes nothing.
            If info.Indicator = 0 Then
                dvAction.Style("display") = String.Empty
                dvAction2.Style("display") = String.Empty
                lbtnViewReceipt.Enabled = False
                lbtnViewReceipt2.Enabled = False
                lblSubmissionID.Text = "&nbsp;"
            ElseIf info.Indicator = 1 Then
                dvAction.Style("display") = "none"
                dvAction2.Style("display") = "none"
            ElseIf info.Indicator = 2 Then
                dvAction.Style("display") = "none"
                dvAction2.Style("display") = "none"
            End If
        End If
    End Sub

    Protected Sub myModalPopup_PopUpComplete(ByVal sender As Object, ByVal e As PopUpCompleteEventArgs) Handles myModalPopup.PopUpComplete
        If e.CommandName = "DeleteRedemption" AndAlso e.Result = PopUpCompleteEventArgs.PopUpResult.OK Then
            ' Setting CartID also writes it to ViewState, and the same ID is then handed to the
            ' presenter's delete.
            Me.CartID = CType(e.CommandArgument, Int32)
            dashboardPresenter.DeleteCartItem(Me.CartID)
            'setting this boolean here so that active/programming deletedshowphysicalListing status does not go to awaiting physical form
            _cartItemDeleted = True
        Else
            ' Cancel, or any other command name, leaves _cartItemDeleted False, so LoadComplete
            ' does not refetch.
            Exit Sub
        End If
    End Sub

#Region "Implementation of IMembershipView"
    Public WriteOnly Property LoginUserInformation() As MinoLix.Web.BusinessObjects.UserInformation Implements IMembershipView.LoginUserInformation
        Set(ByVal value As MinoLix.Web.BusinessObjects.UserInformation)
            If value IsNot Nothing Then
                ' Only a non-null user sets UserID, which also copies it into ViewState. A Nothing
                ' value leaves the previous ID in place.
                UserID = value.UserID
            End If
        End Set
    End Property

    Public WriteOnly Property LoginUserUID() As Integer Implements IMembershipView.LoginUserUID
        Set(ByVal value As Integer)
            ' UniqueIdentifierID is set nowhere else in this page, so LoadPageData's Select sees
            ' whatever arrives here or from ViewState.
            UniqueIdentifierID = value
        End Set
    End Property

    Public WriteOnly Property LoginResult() As MinoLix.Web.BusinessObjects.UserLogin Implements IMembershipView.LoginResult
        Set(ByVal value As MinoLix.Web.BusinessObjects.UserLogin)

        End Set
    End Property

    Public WriteOnly Property IsExistingUser() As Boolean Implements IMembershipView.IsExistingUser
        Set(ByVal value As Boolean)
            _isExistingUser = value
        End Set
    End Property
#End Region

    Public WriteOnly Property RedemptionInformation() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.RedemptionInformation) Implements IDashboardView.RedemptionInformation
        Set(ByVal value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.RedemptionInformation))
            ' Assigning the list and binding at once means every fetch redraws the grid, firing
            ' RowCreated and RowDataBound for each row.
            gvRedemptions.DataSource = value
            gvRedemptions.DataBind()
        End Set
    End Property

#Region "Retrieve Profile Information"
    Protected Sub LoadPageData()
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType().Name, "LoadPageData", String.Empty)

        'Now need to retrieve the user's user_id and uid
        Dim currentLogin As New MinoLix.Web.BusinessObjects.UserLogin
        ' The lookup is keyed on the forms-authentication name of the current user.
        currentLogin.LoginName = Page.User.Identity.Name
        currentLogin.LoginStatus = MinoLix.Web.BusinessObjects.UserLogin.Status.Already_Verified
        membershipPresenter.GetExistingUserInformation(currentLogin)
        ' This call receives Me.UserID, which the page fills only through LoginUserInformation, so
        ' it must run after the membership lookup.
        dashboardPresenter.GetUniqueIdentifierID(Me.UserID)

        ' Check to make sure that the UserID exist
        Select Case Me.UniqueIdentifierID
            ' For example, -1 and any positive value such as 7 load redemptions, while 0 or a
            ' value like -5 signs out and returns to login with typ=001.
            Case -1
                dashboardPresenter.GetRedemptionInformation(Me.UserID, Me.UniqueIdentifierID)
            Case 0
                FormsAuthentication.SignOut()
                ' Redirect without False ends the response here, so nothing after this Select
                ' runs.
                HttpContext.Current.Response.Redirect("/mobile/cydetec/Login.aspx?typ=001")
            Case Is < -1
                FormsAuthentication.SignOut()
                HttpContext.Current.Response.Redirect("/mobile/cydetec/Login.aspx?typ=001")
            Case Else
                dashboardPresenter.GetRedemptionInformation(Me.UserID, Me.UniqueIdentifierID)
        End Select

    End Sub
#End Region
    ''' <summary>
    ''' Null input, text that does not parse as a date in the current culture, and any year of 1900
    ''' or earlier (such as DateTime.MinValue's year 1) all give a non-breaking space. Other dates
    ''' come back as MM/dd/yyyy.
    ''' </summary>
    Public Function FormatDate(data As Object) As String
        If data Is Nothing Then
            Return "&nbsp;"
        End If
        Dim _DT As DateTime
        If DateTime.TryParse(data.ToString, _DT) AndAlso _DT.Year > 1900 Then
            Return _DT.ToString("MM/dd/yyyy")
        End If
        Return "&nbsp;"
    End Function
End Class
