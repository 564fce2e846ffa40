' Stand-in for Telerik UI for ASP.NET AJAX: a server-side menu, written from the page's markup and
' code. Its items render as links that post back; a disabled item renders as plain text.

Public Class RadMenuItem
    Inherits ClientOptions
    Public Property Text As String
    Public Property Value As String
    Public Property Enabled As Boolean = True
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property Items As New List(Of RadMenuItem)
End Class

Public Class RadMenuEventArgs
    Inherits EventArgs
    Public ReadOnly Property Item As RadMenuItem

    Public Sub New(ByVal item As RadMenuItem)
        Me.Item = item
    End Sub
End Class

''' <summary>
''' A click on an enabled item raises ItemClick. The items' Value and Enabled stay in view state.
''' </summary>
Public Class RadMenu
    Inherits WebControl
    Implements IPostBackEventHandler

    Public Event ItemClick As EventHandler(Of RadMenuEventArgs)
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property Items As New List(Of RadMenuItem)
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property CollapseAnimation As New ClientOptions
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property ExpandAnimation As New ClientOptions

    ''' <summary>The items and their nested items, depth first; a click posts back its index here.</summary>
    Private Function AllItems(Optional ByVal Level As List(Of RadMenuItem) = Nothing) As List(Of RadMenuItem)
        Dim Found As New List(Of RadMenuItem)
        For Each Item As RadMenuItem In If(Level, Items)
            Found.Add(Item)
            Found.AddRange(AllItems(Item.Items))
        Next
        Return Found
    End Function

    Public Function FindItemByText(ByVal text As String) As RadMenuItem
        Return AllItems().Find(Function(i) i.Text = text)
    End Function

    Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        Dim Item As RadMenuItem = AllItems()(CInt(eventArgument))
        If Item.Enabled Then RaiseEvent ItemClick(Me, New RadMenuEventArgs(Item))
    End Sub

    Protected Overrides Function SaveViewState() As Object
        Dim Items As List(Of RadMenuItem) = AllItems()
        ' Only each item's Value and Enabled survive a postback. Text, or items added in code,
        ' fall back to the markup. Telerik's RadMenu keeps item changes made after load in view
        ' state.
        Return New Object() {MyBase.SaveViewState(), Items.Select(Function(i) i.Value).ToArray(), Items.Select(Function(i) i.Enabled).ToArray()}
    End Function

    Protected Overrides Sub LoadViewState(ByVal savedState As Object)
        Dim State As Object() = savedState
        MyBase.LoadViewState(State(0))
        Dim Items As List(Of RadMenuItem) = AllItems()
        For i As Integer = 0 To Items.Count - 1
            Items(i).Value = State(1)(i)
            Items(i).Enabled = State(2)(i)
        Next
    End Sub

    Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
        Dim Items As List(Of RadMenuItem) = AllItems()
        For i As Integer = 0 To Items.Count - 1
            If Items(i).Text Is Nothing Then Continue For
            If Items(i).Enabled Then
                writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(Me, i.ToString()))
            Else
                writer.AddStyleAttribute(HtmlTextWriterStyle.Color, "gray")
            End If
            writer.AddStyleAttribute(HtmlTextWriterStyle.WhiteSpace, "nowrap")
            writer.AddStyleAttribute(HtmlTextWriterStyle.MarginRight, "8px")
            writer.RenderBeginTag(If(Items(i).Enabled, HtmlTextWriterTag.A, HtmlTextWriterTag.Span))
            writer.WriteEncodedText(Items(i).Text)
            writer.RenderEndTag()
        Next
    End Sub
End Class
