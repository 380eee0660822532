''' <summary>
''' The site's message popup: a title, a message holding HTML and an OK button that closes it.
''' It sits in its own UpdatePanel, so it shows after partial postbacks as well as full ones.
''' </summary>
Public Class GenericPopup
    Inherits System.Web.UI.UserControl

    Public Enum PopUpButton
        OK
    End Enum

    Public Enum PopUpIcon
        [Error]
    End Enum

    Public Enum PopUpWidth
        Small
    End Enum

    Protected PopupPanel As Panel
    Protected litTitle As Literal
    Protected litMessage As Literal

    ''' <summary>
    ''' Shows the popup; the icon and width become its style classes. The two last strings are
    ''' String.Empty in every call and are not used.
    ''' </summary>
    Public Sub ShowPopup(button As PopUpButton, icon As PopUpIcon, width As PopUpWidth, title As String, message As String, unused1 As String, unused2 As String)
        PopupPanel.CssClass = "popup popup-" & icon.ToString().ToLower() & " popup-" & width.ToString().ToLower()
        litTitle.Text = title
        litMessage.Text = message
        PopupPanel.Visible = True
    End Sub

End Class
