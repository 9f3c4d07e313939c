Imports MinoLix.Web.BusinessObjects

Namespace MinoLix.Web.Views

    ''' <summary>What MembershipPresenter hands a page about the signed-in user.</summary>
    Public Interface IMembershipView
        WriteOnly Property LoginUserInformation As UserInformation
        WriteOnly Property LoginUserUID As Integer
        WriteOnly Property LoginResult As UserLogin
        WriteOnly Property IsExistingUser As Boolean
    End Interface

    ''' <summary>The dashboard that DashboardPresenter fills with the user's claims.</summary>
    Public Interface IDashboardView
        Property UserID As String
        Property CartID As Integer
        Property UniqueIdentifierID As Integer
        WriteOnly Property RedemptionInformation As List(Of RedemptionInformation)
    End Interface

End Namespace
