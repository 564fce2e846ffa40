' Stand-in for Telerik UI for ASP.NET AJAX: a server-side grid of template columns, written from the
' page's markup and code. Rows are dropped on rows with the browser's own drag and drop, which posts
' back; everything else is an ordinary postback too.

Public Class GridColumn
    Inherits ClientOptions
    Public Property UniqueName As String
    Public Property HeaderText As String
    Public Property Visible As Boolean = True
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property ItemStyle As New TableItemStyle
    <PersistenceMode(PersistenceMode.InnerProperty), TemplateContainer(GetType(GridDataItem))> Public Property ItemTemplate As ITemplate
End Class

Public Class GridTemplateColumn
    Inherits GridColumn
End Class

''' <summary>The column that rows are dragged by.</summary>
Public Class GridDragDropColumn
    Inherits GridColumn
End Class

Public Class GridFilterMenu
    Inherits ClientOptions
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property CollapseAnimation As New ClientOptions
End Class

Public Class GridClientSettings
    Inherits ClientOptions
    Public Property AllowRowsDragDrop As Boolean
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property Selecting As New ClientOptions
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property Resizing As New ClientOptions
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property Scrolling As New ClientOptions
End Class

''' <summary>The grid's rows and columns. Paging is off, so there is one page.</summary>
Public Class GridTableView
    Inherits ClientOptions
    Public Property DataKeyNames As String = ""
    ''' <summary>One Hashtable of key values a row, in row order.</summary>
    Public Property DataKeyValues As New ArrayList
    Public Property CurrentPageIndex As Integer
    Public ReadOnly Property PageCount As Integer = 1
    Public ReadOnly Property SortExpressions As New ArrayList
    Public ReadOnly Property GroupByExpressions As New ArrayList
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property PagerStyle As New ClientOptions
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property Columns As New List(Of GridColumn)

    Public Function GetColumn(ByVal columnUniqueName As String) As GridColumn
        Return Columns.Find(Function(c) c.UniqueName = columnUniqueName)
    End Function
End Class

Public Class GridItem
    Inherits TableRow
    Implements INamingContainer
    Public Property ItemIndex As Integer
End Class

Public Class GridDataItem
    Inherits GridItem
    Implements IDataItemContainer

    Public Property DataItem As Object Implements IDataItemContainer.DataItem
    Public Property OwnerTableView As GridTableView
    Public Property OwnerGridID As String

    Public Function GetDataKeyValue(ByVal keyName As String) As Object
        Return CType(OwnerTableView.DataKeyValues(ItemIndex), Hashtable)(keyName)
    End Function

    Public ReadOnly Property DataItemIndex As Integer Implements IDataItemContainer.DataItemIndex
        Get
            Return ItemIndex
        End Get
    End Property

    Public ReadOnly Property DisplayIndex As Integer Implements IDataItemContainer.DisplayIndex
        Get
            Return ItemIndex
        End Get
    End Property
End Class

Public Class GridItemEventArgs
    Inherits EventArgs
    Public ReadOnly Property Item As GridItem

    Public Sub New(ByVal item As GridItem)
        Me.Item = item
    End Sub
End Class

Public Class GridNeedDataSourceEventArgs
    Inherits EventArgs
End Class

Public Class GridDragDropEventArgs
    Inherits EventArgs
    Public ReadOnly Property DraggedItems As New List(Of GridDataItem)
    Public Property DestDataItem As GridDataItem
    ''' <summary>Empty: rows are only dropped on rows.</summary>
    Public ReadOnly Property HtmlElement As String = ""
End Class

''' <summary>
''' Binds the DataTable that NeedDataSource puts in DataSource, a row a GridDataItem, and renders a
''' table of the visible columns. The rows' data keys stay in view state, so on a postback the rows
''' exist again, with their controls, before events are raised.
''' </summary>
Public Class RadGrid
    Inherits WebControl
    Implements INamingContainer, IPostBackEventHandler

    Public Event NeedDataSource As EventHandler(Of GridNeedDataSourceEventArgs)
    Public Event ItemDataBound As EventHandler(Of GridItemEventArgs)
    Public Event RowDrop As EventHandler(Of GridDragDropEventArgs)

    Public Property DataSource As Object
    Public ReadOnly Property Items As New List(Of GridDataItem)
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property MasterTableView As New GridTableView
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property ClientSettings As New GridClientSettings
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property GroupingSettings As New ClientOptions
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property FilterMenu As New GridFilterMenu

    Public Sub Rebind()
        RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs())
        ' The DataSource must be a DataTable in this stub; any other source throws an invalid
        ' cast. Telerik's RadGrid also binds lists, DataSets and other enumerables.
        Dim Rows As DataView = CType(DataSource, DataTable).DefaultView
        Dim Keys As New ArrayList
        For Each Row As DataRowView In Rows
            Dim Values As New Hashtable
            For Each Name As String In MasterTableView.DataKeyNames.Split(","c)
                Values(Name) = Row(Name)
            Next
            Keys.Add(Values)
        Next
        ViewState("DataKeyValues") = Keys
        CreateItems(Rows)
    End Sub

    ' Without rows the items are made again from view state, not bound.
    Private Sub CreateItems(ByVal Rows As DataView)
        Controls.Clear()
        Items.Clear()
        MasterTableView.DataKeyValues = ViewState("DataKeyValues")
        For i As Integer = 0 To MasterTableView.DataKeyValues.Count - 1
            Dim Item As New GridDataItem With {.ID = "i" & i, .ItemIndex = i, .OwnerTableView = MasterTableView, .OwnerGridID = ClientID}
            For Each Column As GridColumn In MasterTableView.Columns
                Dim Cell As New TableCell
                Cell.ApplyStyle(Column.ItemStyle)
                If Column.ItemTemplate IsNot Nothing Then Column.ItemTemplate.InstantiateIn(Cell)
                Item.Cells.Add(Cell)
            Next
            Controls.Add(Item)
            Items.Add(Item)
            If Rows IsNot Nothing Then
                Item.DataItem = Rows(i)
                Item.DataBind()
                ' Here ItemDataBound is raised only for data rows. Telerik's RadGrid also raises
                ' it for header, footer and other items, which is why handlers there check the
                ' item type.
                RaiseEvent ItemDataBound(Me, New GridItemEventArgs(Item))
            End If
        Next
    End Sub

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        MyBase.LoadViewState(savedState)
        If ViewState("DataKeyValues") IsNot Nothing Then CreateItems(Nothing)
    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        If ViewState("DataKeyValues") Is Nothing Then Rebind()
        MyBase.OnPreRender(e)
    End Sub

    ''' <summary>The argument is "dragged row index,destination row index".</summary>
    Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        Dim Indexes As String() = eventArgument.Split(","c)
        ' When AllowRowsDragDrop is off, the argument is ignored and nothing is raised.
        If ClientSettings.AllowRowsDragDrop Then
            Dim Args As New GridDragDropEventArgs With {.DestDataItem = Items(CInt(Indexes(1)))}
            Args.DraggedItems.Add(Items(CInt(Indexes(0))))
            RaiseEvent RowDrop(Me, Args)
        End If
    End Sub

    Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
        Get
            Return HtmlTextWriterTag.Table
        End Get
    End Property

    Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
        Dim Columns As List(Of GridColumn) = MasterTableView.Columns
        writer.RenderBeginTag(HtmlTextWriterTag.Tr)
        For Each Column As GridColumn In Columns.Where(Function(c) c.Visible)
            writer.RenderBeginTag(HtmlTextWriterTag.Th)
            writer.WriteEncodedText(Column.HeaderText)
            writer.RenderEndTag()
        Next
        writer.RenderEndTag()
        If ClientSettings.AllowRowsDragDrop Then Page.ClientScript.GetPostBackEventReference(Me, "")
        For Each Item As GridDataItem In Items
            For c As Integer = 0 To Columns.Count - 1
                Item.Cells(c).Visible = Columns(c).Visible
            Next
            If ClientSettings.AllowRowsDragDrop Then
                Item.Attributes("draggable") = "true"
                Item.Attributes("ondragstart") = "event.dataTransfer.setData('text', '" & Item.ItemIndex & "');"
                Item.Attributes("ondragover") = "event.preventDefault();"
                Item.Attributes("ondrop") = "event.preventDefault(); __doPostBack('" & UniqueID & "', event.dataTransfer.getData('text') + '," & Item.ItemIndex & "');"
            End If
            Item.RenderControl(writer)
        Next
    End Sub
End Class
