' Stand-in for Telerik UI for ASP.NET AJAX: the code blocks, script manager, Ajax manager and Ajax panel
' that the user edit page builds. There is no partial rendering here: every postback is a full one.
Namespace Telerik.Web.UI

    ''' <summary>
    ''' Renders its children, or its render delegate, and nothing of its own.
    ''' </summary>
    Public Class RadCodeBlock
        Inherits Control
    End Class

    ''' <summary>
    ''' Holds the timeout the page sets. With full postbacks only, it renders nothing.
    ''' </summary>
    Public Class RadScriptManager
        Inherits Control

        Public Property AsyncPostBackTimeout As Integer
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
        Public Property UpdatePanelRenderMode As UpdatePanelRenderMode
    End Class

    ''' <summary>
    ''' One Ajax rule. It is kept as a value: a full postback refreshes every control, so a rule whose
    ''' control IDs the page does not hold applies to nothing.
    ''' </summary>
    Public Class AjaxSetting
        Public Property AjaxControlID As String
        Public ReadOnly Property UpdatedControls As New List(Of AjaxUpdatedControl)
    End Class

    Public Class AjaxSettingsCollection
        Inherits List(Of AjaxSetting)
    End Class

    Public Class AjaxRequestEventArgs
        Inherits EventArgs

        Public Sub New(argument As String)
            Me.Argument = argument
        End Sub

        Public ReadOnly Property Argument As String
    End Class

    ''' <summary>
    ''' Renders the client object that $find("ClientID") returns. Its ajaxRequest(argument) posts back
    ''' to the manager, which raises AjaxRequest on the server.
    ''' </summary>
    Public Class RadAjaxManager
        Inherits WebControl
        Implements IPostBackEventHandler

        Public ReadOnly Property AjaxSettings As New AjaxSettingsCollection()

        Public Event AjaxRequest As EventHandler(Of AjaxRequestEventArgs)

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            ' Asking for a postback reference registers __doPostBack with the page.
            Page.ClientScript.GetPostBackEventReference(Me, "")
            writer.Write("<script type=""text/javascript"">" & vbCrLf)
            writer.Write("var $find = $find || function (id) { return $find[id]; };" & vbCrLf)
            writer.Write("$find[""" & ClientID & """] = { ajaxRequest: function (argument) { __doPostBack(""" & UniqueID & """, argument || """"); } };" & vbCrLf)
            writer.Write("</script>")
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            RaiseEvent AjaxRequest(Me, New AjaxRequestEventArgs(eventArgument))
        End Sub
    End Class

    ''' <summary>
    ''' A div with its size, class and attributes around its children.
    ''' </summary>
    Public Class RadAjaxPanel
        Inherits Panel
    End Class

End Namespace
