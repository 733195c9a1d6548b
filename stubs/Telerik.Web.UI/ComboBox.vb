' Stand-in for Telerik UI for ASP.NET AJAX: the combo box and its items, as a plain select.
Namespace Telerik.Web.UI

    Public Enum RadComboBoxExpandDirection
        Up
        Down
    End Enum

    Public Class RadComboBoxItem
        Inherits Control

        Public Property Text As String
        Public Property Value As String
    End Class

    ''' <summary>
    ''' A select with its items, kept in view state. While nothing is chosen the EmptyMessage shows and
    ''' the selected value stays empty. AutoPostBack posts back on change, without validation.
    ''' </summary>
    Public Class RadComboBox
        Inherits WebControl
        Implements IPostBackDataHandler

        ''' <summary>
        ''' Skin, DropDownWidth, ExpandDirection, MaxHeight and EnableScreenBoundaryDetection are
        ''' kept here but never used in rendering.
        ''' </summary>
        Public Property Skin As String
        Public Property DropDownWidth As Unit
        Public Property AutoPostBack As Boolean
        ''' <summary>
        ''' Stored but never read. A change always posts back without validation, while the real
        ''' control validates on AutoPostBack when CausesValidation is true, which is its default.
        ''' </summary>
        Public Property CausesValidation As Boolean
        Public Property EmptyMessage As String
        Public Property ExpandDirection As RadComboBoxExpandDirection
        Public Property EnableScreenBoundaryDetection As Boolean
        Public Property MaxHeight As Unit
        Public ReadOnly Property Items As New List(Of RadComboBoxItem)

        Public Event SelectedIndexChanged As EventHandler

        ''' <summary>
        ''' -1 while nothing is chosen. Without an EmptyMessage the first item is chosen from the start.
        ''' </summary>
        Public Property SelectedIndex As Integer
            Get
                Return CInt(If(ViewState("SelectedIndex"), If(String.IsNullOrEmpty(EmptyMessage) AndAlso Items.Count > 0, 0, -1)))
            End Get
            Set(value As Integer)
                ViewState("SelectedIndex") = value
            End Set
        End Property

        Public Property SelectedValue As String
            Get
                Return If(SelectedIndex >= 0 AndAlso SelectedIndex < Items.Count, Items(SelectedIndex).Value, "")
            End Get
            Set(value As String)
                SelectedIndex = Items.FindIndex(Function(item) item.Value = value)
            End Set
        End Property

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                ' Renders a native select element. The real RadComboBox renders its own
                ' input-and-list markup instead.
                Return HtmlTextWriterTag.Select
            End Get
        End Property

        Protected Overrides Function SaveViewState() As Object
            Return New Triplet(MyBase.SaveViewState(), Items.Select(Function(item) item.Text).ToArray(), Items.Select(Function(item) item.Value).ToArray())
        End Function

        Protected Overrides Sub LoadViewState(savedState As Object)
            Dim state As Triplet = DirectCast(savedState, Triplet)
            MyBase.LoadViewState(state.First)
            Dim texts As String() = DirectCast(state.Second, String())
            Dim values As String() = DirectCast(state.Third, String())
            Items.Clear()
            For index As Integer = 0 To texts.Length - 1
                Items.Add(New RadComboBoxItem With {.Text = texts(index), .Value = values(index)})
            Next
        End Sub

        Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If AutoPostBack Then writer.AddAttribute(HtmlTextWriterAttribute.Onchange, Page.ClientScript.GetPostBackEventReference(Me, ""))
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            If Not String.IsNullOrEmpty(EmptyMessage) Then RenderOption(writer, EmptyMessage, "", SelectedIndex < 0)
            For index As Integer = 0 To Items.Count - 1
                RenderOption(writer, Items(index).Text, Items(index).Value, index = SelectedIndex)
            Next
        End Sub

        Private Shared Sub RenderOption(writer As HtmlTextWriter, text As String, value As String, selected As Boolean)
            writer.AddAttribute(HtmlTextWriterAttribute.Value, value)
            If selected Then writer.AddAttribute(HtmlTextWriterAttribute.Selected, "selected")
            writer.RenderBeginTag(HtmlTextWriterTag.Option)
            writer.WriteEncodedText(text)
            writer.RenderEndTag()
        End Sub

        Public Function LoadPostData(postDataKey As String, postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim index As Integer = Items.FindIndex(Function(item) item.Value = postCollection(postDataKey))
            If index = SelectedIndex Then Return False
            SelectedIndex = index
            Return True
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace
