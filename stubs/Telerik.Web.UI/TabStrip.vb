' Stand-in for Telerik UI for ASP.NET AJAX: the tab strip and the multipage with its page views.
Namespace Telerik.Web.UI

    Public Enum TabStripOrientation
        HorizontalTop
    End Enum

    Public Class RadTab
        Inherits Control

        Public Property Text As String
    End Class

    ''' <summary>
    ''' Renders its tabs as links. A click posts back without validation and selects that tab and the
    ''' page view of the same index in the multipage named by MultiPageID.
    ''' </summary>
    Public Class RadTabStrip
        Inherits WebControl
        Implements IPostBackEventHandler

        Public Property Orientation As TabStripOrientation
        Public Property MultiPageID As String
        Public Property Skin As String
        Public Property CausesValidation As Boolean
        Public ReadOnly Property Tabs As New List(Of RadTab)

        Public Property SelectedIndex As Integer
            Get
                Return CInt(If(ViewState("SelectedIndex"), 0))
            End Get
            Set(value As Integer)
                ViewState("SelectedIndex") = value
            End Set
        End Property

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            For index As Integer = 0 To Tabs.Count - 1
                writer.AddAttribute(HtmlTextWriterAttribute.Class, If(index = SelectedIndex, "rtsLink rtsSelected", "rtsLink"))
                writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(Me, index.ToString()))
                writer.AddStyleAttribute("margin-right", "16px")
                If index = SelectedIndex Then writer.AddStyleAttribute(HtmlTextWriterStyle.FontWeight, "bold")
                writer.RenderBeginTag(HtmlTextWriterTag.A)
                writer.WriteEncodedText(Tabs(index).Text)
                writer.RenderEndTag()
            Next
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            SelectedIndex = Integer.Parse(eventArgument)
            Dim multiPage As RadMultiPage = TryCast(NamingContainer.FindControl(MultiPageID), RadMultiPage)
            If multiPage IsNot Nothing Then multiPage.SelectedIndex = SelectedIndex
        End Sub
    End Class

    Public Class RadMultiPage
        Inherits Panel

        Public Property SelectedIndex As Integer
            Get
                Return CInt(If(ViewState("SelectedIndex"), 0))
            End Get
            Set(value As Integer)
                ViewState("SelectedIndex") = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' One view of its multipage. Every view renders, the unselected ones hidden, so that their inputs
    ''' still post with the form.
    ''' </summary>
    Public Class RadPageView
        Inherits Panel

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            Dim multiPage As RadMultiPage = TryCast(Parent, RadMultiPage)
            If multiPage IsNot Nothing AndAlso multiPage.Controls.OfType(Of RadPageView)().ToList().IndexOf(Me) <> multiPage.SelectedIndex Then
                writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
            End If
            MyBase.AddAttributesToRender(writer)
        End Sub
    End Class

End Namespace
