Imports System.Web.Profile

Namespace MinoLix.Web.UI
    ''' <summary>Base class of the site's pages.</summary>
    Public Class BasePage
        Inherits System.Web.UI.Page
    End Class
End Namespace

Namespace MinoLix.Web.UserInfo
    ''' <summary>The customer's profile, kept by the profile provider: the claim the redemption steps work on.</summary>
    Public Class ProfileCommon
        Inherits ProfileBase

        Public Property CartID As Integer
            Get
                Return GetPropertyValue("CartID")
            End Get
            Set(ByVal value As Integer)
                SetPropertyValue("CartID", value)
            End Set
        End Property

        Public Property SubmissionID As Integer
            Get
                Return GetPropertyValue("SubmissionID")
            End Get
            Set(ByVal value As Integer)
                SetPropertyValue("SubmissionID", value)
            End Set
        End Property
    End Class
End Namespace

Namespace Diagnostics
    ''' <summary>Trace lines of the site, written to the ASP.NET trace of the current request.</summary>
    Public Class CurrentContext
        Public Shared Sub AddTraceInfo(ByVal source As String, ByVal method As String, ByVal info As String)
            System.Web.HttpContext.Current.Trace.Write(source, method & " " & info)
        End Sub
    End Class
End Namespace

Public Class AppGlobal
    ''' <summary>Sets the profile's properties back to 0 so the next page starts fresh; the caller saves.</summary>
    Public Shared Sub ClearWebsiteProfileProperties(ByVal profile As ProfileCommon)
        profile.CartID = 0
        profile.SubmissionID = 0
    End Sub
End Class
