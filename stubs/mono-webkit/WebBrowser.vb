' Stand-in browser engine for Mono's System.Windows.Forms.WebBrowser, which has no engine on this
' host. Mono loads it when MONO_BROWSER_ENGINE=webkit and mono-webkit.dll stands beside the
' program. It draws nothing: it loads a page's markup (about:blank, file: and http: URLs; any other
' scheme gives an empty page that keeps its URL) and answers for the title, the body and the
' elements of the page. Each load is complete before Go returns.
Imports System.Runtime.Remoting.Proxies

''' <summary>The class Mono creates: each new one is a Forwarder to a new Engine.</summary>
<StandIn()> Public Class WebBrowser
    Inherits ContextBoundObject
End Class

<AttributeUsage(AttributeTargets.Class)> Public Class StandInAttribute
    Inherits ProxyAttribute

    Public Overrides Function CreateInstance(ByVal serverType As Type) As MarshalByRefObject
        Return DirectCast(New Forwarder(New Engine(), serverType, GetType(IWebBrowser)).GetTransparentProxy(), MarshalByRefObject)
    End Function
End Class

''' <summary>What the engine does, as IWebBrowser and INavigation.</summary>
Public Class Engine

    Private m_oDocument As Document

    Public Event LoadFinished As LoadFinishedEventHandler
    Public Event StatusChanged As StatusChangedEventHandler

    Public ReadOnly Property Initialized As Boolean

    Public Function Load(ByVal handle As IntPtr, ByVal width As Integer, ByVal height As Integer) As Boolean
        _Initialized = True
        Return True
    End Function

    Public ReadOnly Property Document As IDocument
        Get
            Return If(m_oDocument Is Nothing, Nothing, DirectCast(Forwarder.Create(m_oDocument, GetType(IDocument)), IDocument))
        End Get
    End Property

    Public ReadOnly Property Navigation As INavigation
        Get
            Return DirectCast(Forwarder.Create(Me, GetType(INavigation)), INavigation)
        End Get
    End Property

    Public Sub Go(ByVal url As String)
        Dim sMarkup As String = String.Empty
        Dim sStatus As String = "Done"
        Try
            Select Case New Uri(url).Scheme
                Case Uri.UriSchemeFile
                    sMarkup = IO.File.ReadAllText(New Uri(url).LocalPath)
                Case Uri.UriSchemeHttp
                    sMarkup = New Net.WebClient().DownloadString(url)
            End Select
        Catch ex As System.Exception
            sStatus = ex.Message
        End Try
        m_oDocument = New Document(url, sMarkup)
        RaiseEvent LoadFinished(Me, New LoadFinishedEventArgs(url))
        RaiseEvent StatusChanged(Me, New StatusChangedEventArgs(sStatus, 0))
    End Sub

    Public Sub Go(ByVal url As String, ByVal flags As LoadFlags)
        Go(url)
    End Sub

    Public Sub Reload()
        If m_oDocument IsNot Nothing Then Go(m_oDocument.Url)
    End Sub

    Public Sub Reload(ByVal [option] As ReloadOption)
        Reload()
    End Sub

End Class

''' <summary>A loaded page, as IDocument: its markup, its title, its body and its elements.</summary>
Public Class Document

    Private Const cBody As String = "(?is)(<body[^>]*>)(.*)(</body>)"
    Public Markup As String

    Public Sub New(ByVal url As String, ByVal markup As String)
        Me.Url = url
        Me.Markup = markup
    End Sub

    Public ReadOnly Property Url As String

    Public ReadOnly Property Title As String
        Get
            Return Regex.Match(Markup, "(?is)<title[^>]*>(.*?)</title>").Groups(1).Value.Trim()
        End Get
    End Property

    ''' <summary>The markup between &lt;body&gt; and &lt;/body&gt;; a page without them is all body.</summary>
    Public Property BodyMarkup As String
        Get
            Dim oMatch As Match = Regex.Match(Markup, cBody)
            Return If(oMatch.Success, oMatch.Groups(2).Value, Markup)
        End Get
        Set(ByVal value As String)
            If Regex.IsMatch(Markup, cBody) Then
                Markup = Regex.Replace(Markup, cBody, Function(m) m.Groups(1).Value & value & m.Groups(3).Value)
            Else
                Markup = value
            End If
        End Set
    End Property

    Public ReadOnly Property Body As IElement
        Get
            Return Element.Create("BODY", Function() BodyMarkup, Sub(value) BodyMarkup = value)
        End Get
    End Property

    Public ReadOnly Property DocumentElement As IElement
        Get
            Return Element.Create("HTML", Function() Markup, Sub(value) Markup = value)
        End Get
    End Property

End Class

''' <summary>A part of the page's markup, as IElement, read and written through the given functions.</summary>
Public Class Element

    Private ReadOnly m_fGet As Func(Of String)
    Private ReadOnly m_fSet As Action(Of String)

    Public Shared Function Create(ByVal tagName As String, ByVal fGet As Func(Of String), ByVal fSet As Action(Of String)) As IElement
        Return DirectCast(Forwarder.Create(New Element(tagName, fGet, fSet), GetType(IElement)), IElement)
    End Function

    Private Sub New(ByVal tagName As String, ByVal fGet As Func(Of String), ByVal fSet As Action(Of String))
        Me.TagName = tagName
        m_fGet = fGet
        m_fSet = fSet
    End Sub

    Public ReadOnly Property TagName As String

    Public Property InnerHTML As String
        Get
            Return m_fGet()
        End Get
        Set(ByVal value As String)
            m_fSet(value)
        End Set
    End Property

    ''' <summary>One element per start tag of this element's markup.</summary>
    Public ReadOnly Property All As IElementCollection
        Get
            Dim oAll As New ArrayList()
            For Each oTag As Match In Regex.Matches(InnerHTML, "<([a-zA-Z][a-zA-Z0-9]*)")
                oAll.Add(Create(oTag.Groups(1).Value.ToUpper(), Function() String.Empty, Sub(value)
                                                                                      End Sub))
            Next
            Return DirectCast(Forwarder.Create(oAll, GetType(IElementCollection)), IElementCollection)
        End Get
    End Property

End Class
