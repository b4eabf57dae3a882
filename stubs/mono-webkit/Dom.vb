''' <summary>
''' The parsed page of the browser engine stand-in. Textareas keep their current text in Values.
''' </summary>
Public Class Document
    Inherits Node
    Implements IDocument

    Friend ReadOnly Browser As Engine
    Friend ReadOnly Values As New Dictionary(Of HtmlNode, String)
    Public ReadOnly Property Url As String Implements IDocument.Url

    Public Sub New(browser As Engine, url As String, html As String)
        MyBase.New(Parse(html))
        Me.Browser = browser
        Me.Url = url
    End Sub

    Private Shared Function Parse(html As String) As HtmlNode
        Dim parsed As New HtmlDocument()
        ' An HTML parser turns every CR LF of the page into LF first.
        parsed.LoadHtml(html.Replace(vbCrLf, vbLf))
        Return parsed.DocumentNode
    End Function

    Public ReadOnly Property DocumentElement As IElement Implements IDocument.DocumentElement
        Get
            Return Find(Function(n) n.Name = "html")
        End Get
    End Property

    Public ReadOnly Property Body As IElement Implements IDocument.Body
        Get
            Return Find(Function(n) n.Name = "body")
        End Get
    End Property

    Public Function GetElementById(id As String) As IElement Implements IDocument.GetElementById
        Return Find(Function(n) n.Id = id)
    End Function

    Public Function GetElementsByTagName(name As String) As IElementCollection Implements IDocument.GetElementsByTagName
        Return Elements(Node.Descendants(), name)
    End Function

    Private Function Find(match As Func(Of HtmlNode, Boolean)) As Element
        Return Elements(Node.Descendants(), "*").Cast(Of Element).FirstOrDefault(Function(e) match(e.Node))
    End Function

    Public Overrides Function GetHashCode() As Integer Implements IDocument.GetHashCode
        Return MyBase.GetHashCode()
    End Function

    ' Members the program never calls: each is the shortest that compiles.
    Public Event LoadStopped As EventHandler Implements IDocument.LoadStopped
    ''' <summary>
    ''' CreateAttribute and CreateElement return Nothing in this stub, unlike a browser DOM, which
    ''' makes a new node.
    ''' </summary>
    Public Function CreateAttribute(name As String) As IAttribute Implements IDocument.CreateAttribute
    End Function
    Public Function CreateElement(tagName As String) As IElement Implements IDocument.CreateElement
    End Function
    ''' <summary>
    ''' GetElement does no hit test and InvokeScript runs no script, and both give Nothing; a
    ''' browser would find the element at that point or run the script.
    ''' </summary>
    Public Function GetElement(x As Integer, y As Integer) As IElement Implements IDocument.GetElement
    End Function
    Public Function InvokeScript(script As String) As String Implements IDocument.InvokeScript
    End Function
    Public Property ActiveLinkColor As String Implements IDocument.ActiveLinkColor
    Public Property BackColor As String Implements IDocument.BackColor
    Public Property Background As String Implements IDocument.Background
    Public Property Charset As String Implements IDocument.Charset
    Public Property Cookie As String Implements IDocument.Cookie
    Public Property ForeColor As String Implements IDocument.ForeColor
    Public Property LinkColor As String Implements IDocument.LinkColor
    ''' <summary>
    ''' Title is a plain property that starts as Nothing and never reads the page's title element,
    ''' unlike a browser's document title.
    ''' </summary>
    Public Property Title As String Implements IDocument.Title
    Public Property VisitedLinkColor As String Implements IDocument.VisitedLinkColor
    Public ReadOnly Property Active As IElement Implements IDocument.Active
    Public ReadOnly Property Anchors As IElementCollection Implements IDocument.Anchors
    Public ReadOnly Property Applets As IElementCollection Implements IDocument.Applets
    Public ReadOnly Property DocType As IDocumentType Implements IDocument.DocType
    Public ReadOnly Property Domain As String Implements IDocument.Domain
    Public ReadOnly Property Forms As IElementCollection Implements IDocument.Forms
    Public ReadOnly Property Images As IElementCollection Implements IDocument.Images
    Public ReadOnly Property Implementation As IDOMImplementation Implements IDocument.Implementation
    Public ReadOnly Property Links As IElementCollection Implements IDocument.Links
    Public ReadOnly Property Stylesheets As IStylesheetList Implements IDocument.Stylesheets
    Public ReadOnly Property Window As IWindow Implements IDocument.Window
    ''' <summary>
    ''' Write is ignored here, unlike a browser's document.write, which adds the text to the page.
    ''' </summary>
    Public Sub Write(text As String) Implements IDocument.Write
    End Sub
End Class

''' <summary>
''' What the document and its elements share: the parsed node they stand for.
''' </summary>
Public MustInherit Class Node
    Implements INode

    Friend ReadOnly Node As HtmlNode

    Protected Sub New(node As HtmlNode)
        Me.Node = node
    End Sub

    ''' <summary>
    ''' The elements among nodes whose tag is name, without regard to case ("*" for all).
    ''' </summary>
    Friend Function Elements(nodes As IEnumerable(Of HtmlNode), name As String) As ElementCollection
        Dim doc = If(TryCast(Me, Document), DirectCast(Me, Element).Doc)
        Return New ElementCollection(From n In nodes
                                     Where n.NodeType = HtmlNodeType.Element AndAlso (name = "*" OrElse String.Equals(n.Name, name, StringComparison.OrdinalIgnoreCase))
                                     Select New Element(doc, n))
    End Function

    ''' <summary>
    ''' FireEvent does nothing here except for a click on a submit button inside a form, unlike a
    ''' browser, which dispatches any named event to the node's handlers.
    ''' </summary>
    Public Overridable Sub FireEvent(eventName As String) Implements INode.FireEvent
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean Implements INode.Equals
        Return MyBase.Equals(obj)
    End Function
    Public Overrides Function GetHashCode() As Integer Implements INode.GetHashCode
        Return MyBase.GetHashCode()
    End Function

    ' Members the program never calls: each is the shortest that compiles.
    Public Event Click As NodeEventHandler Implements INode.Click
    Public Event DoubleClick As NodeEventHandler Implements INode.DoubleClick
    Public Event KeyDown As NodeEventHandler Implements INode.KeyDown
    Public Event KeyPress As NodeEventHandler Implements INode.KeyPress
    Public Event KeyUp As NodeEventHandler Implements INode.KeyUp
    Public Event MouseDown As NodeEventHandler Implements INode.MouseDown
    Public Event MouseEnter As NodeEventHandler Implements INode.MouseEnter
    Public Event MouseLeave As NodeEventHandler Implements INode.MouseLeave
    Public Event MouseMove As NodeEventHandler Implements INode.MouseMove
    Public Event MouseOver As NodeEventHandler Implements INode.MouseOver
    Public Event MouseUp As NodeEventHandler Implements INode.MouseUp
    Public Event OnBlur As NodeEventHandler Implements INode.OnBlur
    Public Event OnFocus As NodeEventHandler Implements INode.OnFocus
    ''' <summary>
    ''' AppendChild, InsertBefore, RemoveChild and ReplaceChild change nothing and return Nothing,
    ''' unlike a DOM, which edits the tree.
    ''' </summary>
    Public Function AppendChild(child As INode) As INode Implements INode.AppendChild
    End Function
    Public Function InsertBefore(newChild As INode, refChild As INode) As INode Implements INode.InsertBefore
    End Function
    Public Function RemoveChild(child As INode) As INode Implements INode.RemoveChild
    End Function
    Public Function ReplaceChild(newChild As INode, oldChild As INode) As INode Implements INode.ReplaceChild
    End Function
    Public Property Value As String Implements INode.Value
    Public ReadOnly Property AccessibleObject As IntPtr Implements INode.AccessibleObject
    Public ReadOnly Property Attributes As IAttributeCollection Implements INode.Attributes
    Public ReadOnly Property ChildNodes As INodeList Implements INode.ChildNodes
    Public ReadOnly Property FirstChild As INode Implements INode.FirstChild
    Public ReadOnly Property LastChild As INode Implements INode.LastChild
    Public ReadOnly Property LocalName As String Implements INode.LocalName
    Public ReadOnly Property Owner As IDocument Implements INode.Owner
    Public ReadOnly Property Parent As INode Implements INode.Parent
    Public ReadOnly Property Previous As INode Implements INode.Previous
    Public ReadOnly Property Type As NodeType Implements INode.Type
    Public ReadOnly Property [Next] As INode Implements INode.Next
    Public Sub AttachEventHandler(eventName As String, handler As EventHandler) Implements INode.AttachEventHandler
    End Sub
    Public Sub AttachEventHandler(eventName As String, handler As [Delegate]) Implements INode.AttachEventHandler
    End Sub
    Public Sub DetachEventHandler(eventName As String, handler As EventHandler) Implements INode.DetachEventHandler
    End Sub
    Public Sub DetachEventHandler(eventName As String, handler As [Delegate]) Implements INode.DetachEventHandler
    End Sub
End Class

Public Class Element
    Inherits Node
    Implements IElement

    Friend ReadOnly Doc As Document

    Public Sub New(doc As Document, node As HtmlNode)
        MyBase.New(node)
        Me.Doc = doc
    End Sub

    Public ReadOnly Property Children As IElementCollection Implements IElement.Children
        Get
            Return Elements(Node.ChildNodes, "*")
        End Get
    End Property

    Public ReadOnly Property All As IElementCollection Implements IElement.All
        Get
            Return Elements(Node.Descendants(), "*")
        End Get
    End Property

    Public Function GetElementsByTagName(name As String) As IElementCollection Implements IElement.GetElementsByTagName
        Return Elements(Node.Descendants(), name)
    End Function

    Public ReadOnly Property TagName As String Implements IElement.TagName
        Get
            Return Node.Name.ToUpperInvariant()
        End Get
    End Property

    ''' <summary>
    ''' Setting InnerHTML, InnerText or OuterHTML is ignored in this stub, unlike a browser DOM,
    ''' where it replaces the element's content or the element itself.
    ''' </summary>
    Public Property InnerHTML As String Implements IElement.InnerHTML
        Get
            Return Node.InnerHtml
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property InnerText As String Implements IElement.InnerText
        Get
            Return WebUtility.HtmlDecode(Node.InnerText)
        End Get
        Set(value As String)
        End Set
    End Property

    Public Property OuterHTML As String Implements IElement.OuterHTML
        Get
            Return Node.OuterHtml
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' Attribute names as the DOM knows them: "className" is the class attribute.
    ''' </summary>
    Private Shared Function AttributeName(name As String) As String
        Return If(String.Equals(name, "className", StringComparison.OrdinalIgnoreCase), "class", name)
    End Function

    ''' <summary>
    ''' True for a textarea's value, which is its current text rather than an attribute.
    ''' </summary>
    Private Function IsText(name As String) As Boolean
        Return Node.Name = "textarea" AndAlso String.Equals(name, "value", StringComparison.OrdinalIgnoreCase)
    End Function

    Public Function HasAttribute(name As String) As Boolean Implements IElement.HasAttribute
        Return Node.Attributes.Contains(AttributeName(name))
    End Function

    Public Function GetAttribute(name As String) As String Implements IElement.GetAttribute
        If IsText(name) Then
            Dim text As String = Nothing
            Return If(Doc.Values.TryGetValue(Node, text), text, WebUtility.HtmlDecode(Node.InnerHtml))
        End If
        Return WebUtility.HtmlDecode(Node.GetAttributeValue(AttributeName(name), ""))
    End Function

    Public Sub SetAttribute(name As String, value As String) Implements IElement.SetAttribute
        If IsText(name) Then
            Doc.Values(Node) = value
        Else
            Node.SetAttributeValue(AttributeName(name), WebUtility.HtmlEncode(value))
        End If
    End Sub

    ''' <summary>
    ''' A click on a submit button sends its form as a browser does: its named text fields and the button,
    ''' form-urlencoded in UTF-8 with CR LF line breaks, posted to the form's action or the page's own
    ''' address.
    ''' </summary>
    Public Overrides Sub FireEvent(eventName As String)
        Dim type = GetAttribute("type").ToLowerInvariant()
        Dim form = Node.Ancestors("form").FirstOrDefault()
        Dim submits = If(TagName = "BUTTON", type <> "button" AndAlso type <> "reset", TagName = "INPUT" AndAlso type = "submit")
        If eventName <> "onclick" OrElse Not submits OrElse form Is Nothing Then Return
        Dim fields As New List(Of String)
        ' Only textareas, the clicked button and text-like inputs are sent, disabled ones
        ' included; a browser also sends checked checkboxes, checked radio buttons and the chosen
        ' options of selects, and it leaves out disabled fields.
        For Each field In Elements(form.Descendants(), "*").Cast(Of Element)
            Dim kind = field.GetAttribute("type").ToLowerInvariant()
            Dim sent = field.TagName = "TEXTAREA" OrElse field.Node Is Node OrElse
                field.TagName = "INPUT" AndAlso Not {"submit", "button", "reset", "image", "file", "checkbox", "radio"}.Contains(kind)
            If sent AndAlso field.HasAttribute("name") Then
                Dim value = field.GetAttribute("value").Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
                fields.Add(WebUtility.UrlEncode(field.GetAttribute("name")) & "=" & WebUtility.UrlEncode(value))
            End If
        Next
        Dim action = New Uri(New Uri(Doc.Url), WebUtility.HtmlDecode(form.GetAttributeValue("action", ""))).AbsoluteUri
        Doc.Browser.Open(action, String.Join("&", fields))
    End Sub

    Public Overrides Function GetHashCode() As Integer Implements IElement.GetHashCode
        Return MyBase.GetHashCode()
    End Function

    ' Members the program never calls: each is the shortest that compiles.
    Public Overloads Function AppendChild(child As IElement) As IElement Implements IElement.AppendChild
    End Function
    ''' <summary>
    ''' Disabled and Style are plain properties that aren't tied to the element's attributes, unlike
    ''' a browser DOM.
    ''' </summary>
    Public Property Disabled As Boolean Implements IElement.Disabled
    Public Property OuterText As String Implements IElement.OuterText
    Public Property ScrollLeft As Integer Implements IElement.ScrollLeft
    Public Property ScrollTop As Integer Implements IElement.ScrollTop
    Public Property Style As String Implements IElement.Style
    Public Property TabIndex As Integer Implements IElement.TabIndex
    ''' <summary>
    ''' Nothing is laid out, so every size, offset and scroll value reads 0, where a browser gives
    ''' the rendered measures.
    ''' </summary>
    Public ReadOnly Property ClientHeight As Integer Implements IElement.ClientHeight
    Public ReadOnly Property ClientWidth As Integer Implements IElement.ClientWidth
    Public ReadOnly Property ContentStream As IO.Stream Implements IElement.ContentStream
    Public ReadOnly Property OffsetHeight As Integer Implements IElement.OffsetHeight
    Public ReadOnly Property OffsetLeft As Integer Implements IElement.OffsetLeft
    Public ReadOnly Property OffsetParent As IElement Implements IElement.OffsetParent
    Public ReadOnly Property OffsetTop As Integer Implements IElement.OffsetTop
    Public ReadOnly Property OffsetWidth As Integer Implements IElement.OffsetWidth
    Public ReadOnly Property ScrollHeight As Integer Implements IElement.ScrollHeight
    Public ReadOnly Property ScrollWidth As Integer Implements IElement.ScrollWidth
    Public Sub Blur() Implements IElement.Blur
    End Sub
    Public Sub Focus() Implements IElement.Focus
    End Sub
    Public Sub ScrollIntoView(alignWithTop As Boolean) Implements IElement.ScrollIntoView
    End Sub
End Class

Public Class ElementCollection
    Inherits ArrayList
    Implements IElementCollection

    Public Sub New(items As IEnumerable(Of Element))
        MyBase.New(items.ToList())
    End Sub

    Private Property NodeItem(index As Integer) As INode Implements INodeList.Item
        Get
            Return Me(index)
        End Get
        Set(value As INode)
        End Set
    End Property
    Private Property ElementItem(index As Integer) As IElement Implements IElementCollection.Item
        Get
            Return Me(index)
        End Get
        Set(value As IElement)
        End Set
    End Property
    Public Overrides Function GetHashCode() As Integer Implements INodeList.GetHashCode, IElementCollection.GetHashCode
        Return MyBase.GetHashCode()
    End Function
End Class
