''' <summary>
''' The site's popup for mobile pages: asks the user and reports the answer, with the command name
''' and argument it was shown with, through PopUpComplete.
''' </summary>
Public Class GenericPopupMobile
    Inherits System.Web.UI.UserControl

    Public Enum PopUpButton
        OKCancel
    End Enum

    Public Enum PopUpIcon
        Question
    End Enum

    Protected pnlPopup As Panel
    Protected imgIcon As Image
    Protected litTitle As Literal
    Protected litMessage As Literal

    Public Event PopUpComplete(ByVal sender As Object, ByVal e As PopUpCompleteEventArgs)

    ''' <summary>Shows the popup; the message may hold HTML. The command is kept in ViewState for the answer.</summary>
    Public Sub ShowPopup(ByVal button As PopUpButton, ByVal icon As PopUpIcon, ByVal title As String, ByVal message As String, ByVal commandName As String, ByVal commandArgument As Object)
        imgIcon.ImageUrl = "/images/mobile/" & icon.ToString().ToLower() & ".png"
        litTitle.Text = title
        litMessage.Text = message
        ViewState("CommandName") = commandName
        ViewState("CommandArgument") = commandArgument
        pnlPopup.Visible = True
    End Sub

    Protected Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        Complete(PopUpCompleteEventArgs.PopUpResult.OK)
    End Sub

    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs)
        Complete(PopUpCompleteEventArgs.PopUpResult.Cancel)
    End Sub

    Private Sub Complete(ByVal result As PopUpCompleteEventArgs.PopUpResult)
        pnlPopup.Visible = False
        RaiseEvent PopUpComplete(Me, New PopUpCompleteEventArgs With {.CommandName = ViewState("CommandName"), .CommandArgument = ViewState("CommandArgument"), .Result = result})
    End Sub
End Class

Public Class PopUpCompleteEventArgs
    Inherits EventArgs

    Public Enum PopUpResult
        OK
        Cancel
    End Enum

    Public Property CommandName As String
    Public Property CommandArgument As Object
    Public Property Result As PopUpResult
End Class
