' Small working replacement for the layout serializer of the docking library AvalonDock, which is
' not served here; written from the program's callers (View/MainWindow.xaml.vb). It writes which
' panes the layout holds and which are shown, as plain XML of its own:
'   <Layout>
'     <LayoutDocument ContentId="conversion" />
'     <LayoutAnchorable ContentId="log" IsHidden="false" IsAutoHidden="true" />
'   </Layout>
' and reads it back onto the DockingManager's current layout: each content whose ContentId is in
' the file goes through the LayoutSerializationCallback, which may give it new Content or cancel it
' (the content is then dropped from the layout), and takes the stored hidden and auto-hidden state.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq

Namespace AvalonDock.Layout.Serialization

    Public Class LayoutSerializationCallbackEventArgs
        Inherits CancelEventArgs

        Public Sub New(model As LayoutContent, content As Object)
            Me.Model = model
            Me.Content = content
        End Sub

        Public ReadOnly Property Model As LayoutContent

        Public Property Content As Object
    End Class

    Public Class XmlLayoutSerializer

        Private ReadOnly _manager As DockingManager

        Public Sub New(manager As DockingManager)
            _manager = manager
        End Sub

        Public Event LayoutSerializationCallback As EventHandler(Of LayoutSerializationCallbackEventArgs)

        Public Sub Serialize(stream As Stream)
            Dim root As New XElement("Layout")
            If _manager.Layout IsNot Nothing Then
                For Each content In _manager.Layout.Descendents().OfType(Of LayoutContent)()
                    Dim anchorable = TryCast(content, LayoutAnchorable)
                    Dim element As New XElement(If(anchorable Is Nothing, "LayoutDocument", "LayoutAnchorable"),
                                                New XAttribute("ContentId", If(content.ContentId, String.Empty)))
                    If anchorable IsNot Nothing Then
                        element.Add(New XAttribute("IsHidden", anchorable.IsHidden),
                                    New XAttribute("IsAutoHidden", anchorable.AutoHideState))
                    End If
                    root.Add(element)
                Next
            End If
            ' The caller owns the stream and closes it.
            Using writer = XmlWriter.Create(stream, New XmlWriterSettings() With {.Indent = True, .CloseOutput = False})
                root.WriteTo(writer)
            End Using
        End Sub

        Public Sub Deserialize(stream As Stream)
            Dim document = XDocument.Load(stream)
            Dim saved As New Dictionary(Of String, XElement)(StringComparer.Ordinal)
            For Each element In document.Root.Elements()
                Dim contentId = CStr(element.Attribute("ContentId"))
                If Not String.IsNullOrEmpty(contentId) AndAlso Not saved.ContainsKey(contentId) Then
                    saved.Add(contentId, element)
                End If
            Next
            If _manager.Layout Is Nothing Then Return

            For Each content In _manager.Layout.Descendents().OfType(Of LayoutContent)().ToList()
                Dim element As XElement = Nothing
                If content.ContentId Is Nothing OrElse Not saved.TryGetValue(content.ContentId, element) Then Continue For
                Dim args As New LayoutSerializationCallbackEventArgs(content, content.Content)
                RaiseEvent LayoutSerializationCallback(Me, args)
                If args.Cancel Then
                    content.Parent?.RemoveChild(content)
                    Continue For
                End If
                content.Content = args.Content
                Dim anchorable = TryCast(content, LayoutAnchorable)
                If anchorable IsNot Nothing Then
                    anchorable.SetState(ReadFlag(element, "IsHidden"), ReadFlag(element, "IsAutoHidden"))
                End If
            Next
        End Sub

        Private Shared Function ReadFlag(element As XElement, name As String) As Boolean
            Return String.Equals(CStr(element.Attribute(name)), "true", StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

End Namespace
