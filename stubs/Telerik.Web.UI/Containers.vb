' Stand-in for Telerik UI for ASP.NET AJAX: plain server-side Web Forms controls, written from the
' page's markup and code. Every action is an ordinary postback; AJAX partial rendering and the
' client-side API are not rebuilt. Attributes that only tune looks or client-side behaviour are kept
' as expando attributes without effect.

''' <summary>Settings object of the markup whose attributes only tune looks or client behaviour.</summary>
Public Class ClientOptions
    Implements IAttributeAccessor
    Private ReadOnly Values As New Hashtable(StringComparer.OrdinalIgnoreCase)

    Public Function GetAttribute(ByVal key As String) As String Implements IAttributeAccessor.GetAttribute
        Return Values(key)
    End Function

    Public Sub SetAttribute(ByVal key As String, ByVal value As String) Implements IAttributeAccessor.SetAttribute
        Values(key) = value
    End Sub
End Class

''' <summary>
''' A ScriptManager, so that ScriptManager.RegisterStartupScript finds one on the page; without
''' partial rendering every postback is a full one.
''' </summary>
Public Class RadScriptManager
    Inherits ScriptManager

    Public Sub New()
        EnablePartialRendering = False
    End Sub
End Class

Public Class RadCodeBlock
    Inherits Control
End Class

Public Class RadAjaxPanel
    Inherits Panel
End Class

Public Class AjaxRequestEventArgs
    Inherits EventArgs
    Public ReadOnly Property Argument As String

    Public Sub New(ByVal argument As String)
        Me.Argument = argument
    End Sub
End Class

Public Class AjaxSetting
    Inherits ClientOptions
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property UpdatedControls As New List(Of AjaxUpdatedControl)
End Class

Public Class AjaxUpdatedControl
    Inherits ClientOptions
End Class

''' <summary>
''' Alert shows a message in the page that comes back; a postback aimed at the manager with an
''' argument raises AjaxRequest. AjaxSettings parse and do nothing.
''' </summary>
Public Class RadAjaxManager
    Inherits WebControl
    Implements IPostBackEventHandler

    Public Event AjaxRequest As EventHandler(Of AjaxRequestEventArgs)
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property AjaxSettings As New List(Of AjaxSetting)

    Public Sub Alert(ByVal text As String)
        Page.ClientScript.RegisterStartupScript(GetType(RadAjaxManager), "alert", "alert(" & HttpUtility.JavaScriptStringEncode(text, True) & ");", True)
    End Sub

    Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        RaiseEvent AjaxRequest(Me, New AjaxRequestEventArgs(eventArgument))
    End Sub

    Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
        Page.ClientScript.GetPostBackEventReference(Me, "")
        MyBase.OnPreRender(e)
    End Sub

    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
    End Sub
End Class

Public Class RadTab
    Public Property Text As String
End Class

''' <summary>
''' Tabs render as links; choosing one selects the page view of the same index in MultiPageID.
''' </summary>
Public Class RadTabStrip
    Inherits WebControl
    Implements IPostBackEventHandler

    Public Property MultiPageID As String
    <PersistenceMode(PersistenceMode.InnerProperty)> Public ReadOnly Property Tabs As New List(Of RadTab)

    Public Property SelectedIndex As Integer
        Get
            Return If(ViewState("SelectedIndex"), 0)
        End Get
        Set(ByVal value As Integer)
            ViewState("SelectedIndex") = value
        End Set
    End Property

    Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        SelectedIndex = CInt(eventArgument)
        CType(NamingContainer.FindControl(MultiPageID), RadMultiPage).SelectedIndex = SelectedIndex
    End Sub

    Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
        For i As Integer = 0 To Tabs.Count - 1
            writer.AddAttribute(HtmlTextWriterAttribute.Href, Page.ClientScript.GetPostBackClientHyperlink(Me, i.ToString()))
            If i = SelectedIndex Then writer.AddStyleAttribute(HtmlTextWriterStyle.FontWeight, "bold")
            writer.AddStyleAttribute(HtmlTextWriterStyle.Padding, "4px 12px")
            writer.RenderBeginTag(HtmlTextWriterTag.A)
            writer.WriteEncodedText(Tabs(i).Text)
            writer.RenderEndTag()
        Next
    End Sub
End Class

''' <summary>
''' Shows the selected page view; the others stay in the form, hidden, so their fields still post.
''' </summary>
Public Class RadMultiPage
    Inherits Panel

    Public Property SelectedIndex As Integer
        Get
            Return If(ViewState("SelectedIndex"), 0)
        End Get
        Set(ByVal value As Integer)
            ViewState("SelectedIndex") = value
        End Set
    End Property

    Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
        Dim Views As List(Of RadPageView) = Controls.OfType(Of RadPageView)().ToList()
        For i As Integer = 0 To Views.Count - 1
            Views(i).Style("display") = If(i = SelectedIndex, "block", "none")
        Next
        MyBase.RenderContents(writer)
    End Sub
End Class

Public Class RadPageView
    Inherits Panel
End Class
