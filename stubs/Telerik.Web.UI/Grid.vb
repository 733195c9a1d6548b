' Stand-in for Telerik UI for ASP.NET AJAX: the grid with its table view, columns and settings. Paging,
' sorting and filtering run on the server, on a DataView with string expressions.
Namespace Telerik.Web.UI

    Public Enum GridKnownFunction
        NoFilter
        Contains
    End Enum

    Public Enum GridPagerMode
        ''' <summary>
        ''' Only the Next/Prev pager exists here. The real enum also has numeric, advanced and
        ''' slider modes, and its default shows page numbers as well.
        ''' </summary>
        NextPrev
    End Enum

    Public Class GridPagerStyle
        Public Property Mode As GridPagerMode
    End Class

    Public Class GridGroupingSettings
        Public Property CaseSensitive As Boolean = True
    End Class

    Public Class GridSelectingSettings
        Public Property AllowRowSelect As Boolean
    End Class

    Public Class GridResizingSettings
        Public Property AllowResizeToFit As Boolean
        Public Property AllowColumnResize As Boolean
        Public Property AllowRowResize As Boolean
        Public Property ResizeGridOnColumnResize As Boolean
        Public Property ClipCellContentOnResize As Boolean
        Public Property EnableRealTimeResize As Boolean
    End Class

    ''' <summary>
    ''' Client-side settings. They are kept as values and change nothing on the server.
    ''' </summary>
    Public Class GridClientSettings
        Public Enum GridColumnsReorderMethod
            Swap
            Reorder
        End Enum

        Public Property AllowColumnsReorder As Boolean
        Public Property ReorderColumnsOnClient As Boolean
        Public Property ColumnsReorderMethod As GridColumnsReorderMethod
        Public Property EnableRowHoverStyle As Boolean
        Public ReadOnly Property Selecting As New GridSelectingSettings()
        Public ReadOnly Property Resizing As New GridResizingSettings()
    End Class

    Public MustInherit Class GridColumn
        Public Property DataField As String
        Public Property HeaderText As String
        Public Property SortExpression As String
        Public Property UniqueName As String
        Public Property DataType As Type
        Public Property AutoPostBackOnFilter As Boolean
        Public Property CurrentFilterFunction As GridKnownFunction
        Public ReadOnly Property ItemStyle As New TableItemStyle()
        Public ReadOnly Property HeaderStyle As New TableItemStyle()

        ''' <summary>
        ''' Fills the cell of one row. Data-bound content is bound later, through the row's container.
        ''' </summary>
        Friend MustOverride Sub FillCell(cell As TableCell, row As DataRowView)
    End Class

    ''' <summary>
    ''' Shows its DataField as a date in the page's culture.
    ''' </summary>
    Public Class GridDateTimeColumn
        Inherits GridColumn

        Friend Overrides Sub FillCell(cell As TableCell, row As DataRowView)
            cell.Text = HttpUtility.HtmlEncode(Convert.ToString(row(DataField), Globalization.CultureInfo.CurrentCulture))
        End Sub
    End Class

    ''' <summary>
    ''' Instantiates its ItemTemplate in each cell.
    ''' </summary>
    Public Class GridTemplateColumn
        Inherits GridColumn

        Public Property ItemTemplate As ITemplate

        Friend Overrides Sub FillCell(cell As TableCell, row As DataRowView)
            ItemTemplate.InstantiateIn(cell)
        End Sub
    End Class

    Public Class GridTableView
        Public Property DataKeyNames As String()
        Public Property ClientDataKeyNames As String()
        Public Property AllowFilteringByColumn As Boolean
        Public ReadOnly Property PagerStyle As New GridPagerStyle()
        Public ReadOnly Property Columns As New List(Of GridColumn)
    End Class

    ''' <summary>
    ''' One row of the current page. As a naming data item container, data binding inside it sees its
    ''' row, so templates that call Eval read that row.
    ''' </summary>
    Friend Class GridDataItem
        Inherits TableRow
        Implements INamingContainer, IDataItemContainer

        Public Sub New(row As DataRowView, index As Integer)
            DataItem = row
            DataItemIndex = index
            EnableViewState = False
        End Sub

        Public ReadOnly Property DataItem As Object Implements IDataItemContainer.DataItem
        Public ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex

        Public ReadOnly Property DisplayIndex As Integer Implements IDataItemContainer.DisplayIndex
            Get
                Return DataItemIndex
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A table with a header row (sort links), a filter row (a box per column), the rows of the current
    ''' page, a Next/Prev pager and a status bar. NeedDataSource is raised whenever the grid renders
    ''' without a DataSource: on its first render, after paging, sorting, filtering and Rebind.
    ''' </summary>
    Public Class RadGrid
        Inherits WebControl
        Implements INamingContainer, IPostBackEventHandler

        Public Property AllowPaging As Boolean
        Public Property AllowSorting As Boolean
        Public Property Skin As String
        ''' <summary>
        ''' Never read: only the declared columns show. The default here is False, whereas the real
        ''' RadGrid defaults to True and generates columns from the data.
        ''' </summary>
        Public Property AutoGenerateColumns As Boolean
        Public Property PageSize As Integer = 10
        ''' <summary>
        ''' Stored but never read; filtering and sorting always go through DataView expressions.
        ''' </summary>
        Public Property EnableLinqExpressions As Boolean
        Public Property ShowStatusBar As Boolean
        Public Property DataSource As Object
        Public ReadOnly Property MasterTableView As New GridTableView()
        Public ReadOnly Property GroupingSettings As New GridGroupingSettings()
        Public ReadOnly Property ClientSettings As New GridClientSettings()

        Public Event NeedDataSource As EventHandler

        Private ReadOnly filterBoxes As New Dictionary(Of GridColumn, TextBox)
        Private ReadOnly items As New List(Of GridDataItem)
        Private rowCount As Integer

        Private Property CurrentPageIndex As Integer
            Get
                Return CInt(If(ViewState("PageIndex"), 0))
            End Get
            Set(value As Integer)
                ViewState("PageIndex") = value
            End Set
        End Property

        Private Property SortOrder As String
            Get
                Return CStr(If(ViewState("Sort"), ""))
            End Get
            Set(value As String)
                ViewState("Sort") = value
            End Set
        End Property

        ''' <summary>
        ''' Drops the data, so that the grid asks for it again before it renders.
        ''' </summary>
        Public Sub Rebind()
            DataSource = Nothing
        End Sub

        Protected Overrides Sub CreateChildControls()
            If Not MasterTableView.AllowFilteringByColumn Then Return
            For Each column As GridColumn In MasterTableView.Columns
                ' Each filter cell is a bare text box. The real filter row also adds a button with
                ' a menu of filter functions.
                Dim box As New TextBox With {.ID = "Filter_" & column.UniqueName, .AutoPostBack = column.AutoPostBackOnFilter, .Width = Unit.Percentage(90)}
                AddHandler box.TextChanged, Sub() CurrentPageIndex = 0
                Controls.Add(box)
                filterBoxes(column) = box
            Next
        End Sub

        Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim parts As String() = eventArgument.Split("$"c)
            If parts(0) = "Sort" Then
                ' Each click only toggles between ASC and DESC. The real grid by default returns
                ' to unsorted on the third click.
                SortOrder = parts(1) & If(SortOrder = parts(1) & " ASC", " DESC", " ASC")
            ElseIf parts(0) = "Page" Then
                CurrentPageIndex = Math.Max(0, CurrentPageIndex + If(parts(1) = "Next", 1, -1))
            End If
            Rebind()
        End Sub

        Private Function FilterExpression() As String
            Dim conditions As New List(Of String)
            For Each entry In filterBoxes
                ' Only Contains filters. The real grid also applies its other known functions,
                ' such as EqualTo or StartsWith, which this enum lacks.
                If entry.Value.Text = "" OrElse entry.Key.CurrentFilterFunction <> GridKnownFunction.Contains Then Continue For
                Dim pattern As New Text.StringBuilder()
                For Each character As Char In entry.Value.Text
                    pattern.Append(If("*%[]".Contains(character), "[" & character & "]", If(character = "'"c, "''", character.ToString())))
                Next
                conditions.Add("Convert([" & entry.Key.DataField & "], 'System.String') LIKE '*" & pattern.ToString() & "*'")
            Next
            Return String.Join(" AND ", conditions)
        End Function

        Protected Overrides Sub OnPreRender(e As EventArgs)
            MyBase.OnPreRender(e)
            EnsureChildControls()
            If DataSource Is Nothing Then RaiseEvent NeedDataSource(Me, EventArgs.Empty)
            Dim view As DataView = If(TryCast(DataSource, DataView), New DataView(DirectCast(DataSource, DataTable)))
            view.Table.CaseSensitive = GroupingSettings.CaseSensitive
            view.RowFilter = FilterExpression()
            view.Sort = SortOrder
            rowCount = view.Count
            Dim size As Integer = If(AllowPaging, PageSize, Math.Max(1, rowCount))
            CurrentPageIndex = Math.Max(0, Math.Min(CurrentPageIndex, (rowCount - 1) \ size))
            For index As Integer = CurrentPageIndex * size To Math.Min(rowCount, (CurrentPageIndex + 1) * size) - 1
                Dim item As New GridDataItem(view(index), index)
                Controls.Add(item)
                For Each column As GridColumn In MasterTableView.Columns
                    Dim cell As New TableCell()
                    cell.ApplyStyle(column.ItemStyle)
                    item.Cells.Add(cell)
                    column.FillCell(cell, view(index))
                Next
                item.DataBind()
                items.Add(item)
            Next
        End Sub

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Private Sub RenderLink(writer As HtmlTextWriter, text As String, argument As String)
            writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(Me, argument))
            writer.RenderBeginTag(HtmlTextWriterTag.A)
            writer.WriteEncodedText(text)
            writer.RenderEndTag()
        End Sub

        Protected Overrides Sub RenderContents(writer As HtmlTextWriter)
            Dim columns As List(Of GridColumn) = MasterTableView.Columns
            writer.AddAttribute(HtmlTextWriterAttribute.Class, "rgMasterTable")
            writer.AddStyleAttribute(HtmlTextWriterStyle.Width, "100%")
            writer.RenderBeginTag(HtmlTextWriterTag.Table)
            writer.RenderBeginTag(HtmlTextWriterTag.Tr)
            For Each column As GridColumn In columns
                writer.RenderBeginTag(HtmlTextWriterTag.Th)
                If AllowSorting Then
                    RenderLink(writer, column.HeaderText, "Sort$" & column.SortExpression)
                    If SortOrder.StartsWith(column.SortExpression & " ") Then writer.Write(If(SortOrder.EndsWith(" ASC"), " &#9650;", " &#9660;"))
                Else
                    writer.WriteEncodedText(column.HeaderText)
                End If
                writer.RenderEndTag()
            Next
            writer.RenderEndTag()
            If filterBoxes.Count > 0 Then
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "rgFilterRow")
                writer.RenderBeginTag(HtmlTextWriterTag.Tr)
                For Each column As GridColumn In columns
                    writer.RenderBeginTag(HtmlTextWriterTag.Td)
                    filterBoxes(column).RenderControl(writer)
                    writer.RenderEndTag()
                Next
                writer.RenderEndTag()
            End If
            For Each item As GridDataItem In items
                item.RenderControl(writer)
            Next
            If items.Count = 0 Then writer.Write("<tr><td colspan=""" & columns.Count & """>No records to display.</td></tr>")
            writer.RenderEndTag()
            If AllowPaging Then
                Dim pageCount As Integer = Math.Max(1, (rowCount + PageSize - 1) \ PageSize)
                writer.AddAttribute(HtmlTextWriterAttribute.Class, "rgPager")
                writer.RenderBeginTag(HtmlTextWriterTag.Div)
                If CurrentPageIndex > 0 Then RenderLink(writer, "< Prev", "Page$Prev")
                writer.Write(" Page " & (CurrentPageIndex + 1) & " of " & pageCount & " ")
                If CurrentPageIndex < pageCount - 1 Then RenderLink(writer, "Next >", "Page$Next")
                writer.RenderEndTag()
            End If
            If ShowStatusBar Then writer.Write("<div class=""rgStatus"">" & rowCount & " items</div>")
        End Sub
    End Class

End Namespace
