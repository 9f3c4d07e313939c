Namespace MinoLix.Web.BusinessObjects

    ''' <summary>A sign-in attempt: the login name and how far it got.</summary>
    Public Class UserLogin
        Public Enum Status
            Already_Verified
        End Enum

        Public Property LoginName As String
        Public Property LoginStatus As Status
    End Class

    ''' <summary>A customer of the site.</summary>
    Public Class UserInformation
        Public Property UserID As String
    End Class

    ''' <summary>One reward claim (redemption). Indicator 0 is a claim still being filled in.</summary>
    Public Class RedemptionInformation
        Public Property SubmissionID As Integer
        Public Property MichBrandID As String
        Public Property Indicator As Integer
        Public Property RedemptionDate As String
        Public Property Status As String
    End Class

End Namespace
