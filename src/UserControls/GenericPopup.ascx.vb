' A question in a panel of the page, answered by a postback, which raises PopUpComplete
Public Class GenericPopup
    Inherits System.Web.UI.UserControl

    Public Enum PopUpButton
        YesNo
    End Enum

    Public Enum PopUpIcon
        Question
    End Enum

    Public Enum PopUpWidth
        Normal
    End Enum

    Protected WithEvents pnlPopup As Panel
    Protected WithEvents lblTitle As Label
    Protected WithEvents lblMessage As Label
    Protected WithEvents btnYes As Button
    Protected WithEvents btnNo As Button

    Public Event PopUpComplete(ByVal sender As Object, ByVal e As PopUpCompleteEventArgs)

    ''' <summary>
    ''' The command name and argument go into ViewState, so they survive the postback that answers
    ''' the question and come back in PopUpCompleteEventArgs. The icon and width names become CSS
    ''' classes, giving for example "popup Question Normal".
    ''' </summary>
    Public Sub ShowPopup(ByVal buttons As PopUpButton, ByVal icon As PopUpIcon, ByVal width As PopUpWidth, ByVal title As String,
                         ByVal message As String, ByVal commandName As String, ByVal commandArgument As String)
        pnlPopup.CssClass = "popup " & icon.ToString & " " & width.ToString
        ' The title is HTML-encoded but the message is not, so a caller can pass markup in message
        ' and must encode any user text in it.
        lblTitle.Text = HttpUtility.HtmlEncode(title)
        lblMessage.Text = message
        ViewState("CommandName") = commandName
        ViewState("CommandArgument") = commandArgument
        pnlPopup.Visible = True
    End Sub

    ''' <summary>
    ''' Both buttons share this handler: btnYes as sender gives Yes, and any other sender gives No.
    ''' The panel is hidden before the event is raised, so it stays closed unless a PopUpComplete
    ''' handler shows it again.
    ''' </summary>
    Protected Sub Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnYes.Click, btnNo.Click
        pnlPopup.Visible = False
        RaiseEvent PopUpComplete(Me, New PopUpCompleteEventArgs With {.CommandName = ViewState("CommandName"),
            .CommandArgument = ViewState("CommandArgument"),
            .Result = If(sender Is btnYes, PopUpCompleteEventArgs.PopUpResult.Yes, PopUpCompleteEventArgs.PopUpResult.No)})
    End Sub

End Class

Public Class PopUpCompleteEventArgs
    Inherits System.EventArgs

    Public Enum PopUpResult
        Yes
        No
    End Enum

    Public Property CommandName As String
    Public Property CommandArgument As String
    Public Property Result As PopUpResult
End Class
