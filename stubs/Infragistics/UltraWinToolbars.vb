' Stand-in for the Infragistics WinForms controls: the toolbars manager (Infragistics.Win.UltraWinToolbars),
' showing each toolbar as a ToolStrip docked at the top of its container.
Namespace Infragistics.Win.UltraWinToolbars

    Public Enum DockedPosition
        Left
        Right
        Top
        Bottom
    End Enum

    Public Enum ToolDisplayStyle
        [Default]
        TextOnlyAlways
    End Enum

    Public Class UltraToolbarsManager
        Inherits Component
        Implements ISupportInitialize

        Private _DockWithinContainer As Control

        Public ReadOnly Property Tools As ToolsCollection
        Public ReadOnly Property Toolbars As UltraToolbarsCollection
        Public Property DesignerFlags As Integer
        Public Property DockWithinContainerBaseType As Type

        Public Event ToolClick(ByVal sender As Object, ByVal e As ToolClickEventArgs)

        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
            Tools = New ToolsCollection(Me)
            Toolbars = New UltraToolbarsCollection(Me)
        End Sub

        ' The toolbars dock at its top, and its KeyDown (the form previews keys) fires the shortcuts.
        Public Property DockWithinContainer As Control
            Get
                Return _DockWithinContainer
            End Get
            Set(ByVal value As Control)
                If _DockWithinContainer IsNot Nothing Then RemoveHandler _DockWithinContainer.KeyDown, AddressOf ContainerKeyDown
                _DockWithinContainer = value
                If value IsNot Nothing Then AddHandler value.KeyDown, AddressOf ContainerKeyDown
                For Each Toolbar As UltraToolbar In Toolbars
                    Attach(Toolbar)
                Next
            End Set
        End Property

        ' Added last, the strip is at the back of the z-order, so it docks first and spans the width.
        Friend Sub Attach(ByVal Toolbar As UltraToolbar)
            If _DockWithinContainer IsNot Nothing AndAlso Toolbar.Strip.Parent IsNot _DockWithinContainer Then _DockWithinContainer.Controls.Add(Toolbar.Strip)
        End Sub

        Friend Sub OnToolClick(ByVal Tool As ToolBase)
            RaiseEvent ToolClick(Me, New ToolClickEventArgs(Tool))
        End Sub

        Friend Sub ShowToolbars()
            For Each Toolbar As UltraToolbar In Toolbars
                Toolbar.Build()
            Next
        End Sub

        Private Sub ContainerKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            For Each Tool As ToolBase In Tools
                If Tool.SharedProps.Shortcut <> Shortcut.None AndAlso CType(Tool.SharedProps.Shortcut, Keys) = e.KeyData Then
                    e.Handled = True
                    OnToolClick(Tool)
                    Exit For
                End If
            Next
        End Sub

        ' Keeps the tools (key, shortcut and, with SaveCustomizations, caption and display style)
        ' and the toolbars (key, visibility, tool keys in order).
        Public Sub SaveAsXml(ByVal File As String, ByVal SaveCustomizations As Boolean)
            Dim Doc As New XmlDocument
            Dim Root As XmlElement = AddElement(Doc, "ToolbarsManager")
            For Each Tool As ToolBase In Tools
                Dim Element As XmlElement = AddElement(Root, "Tool", "Key", Tool.Key, "Shortcut", Tool.SharedProps.Shortcut)
                If SaveCustomizations Then
                    Element.SetAttribute("Caption", Tool.CustomizedCaption)
                    Element.SetAttribute("DisplayStyle", Tool.CustomizedDisplayStyle.ToString())
                End If
            Next
            For Each Toolbar As UltraToolbar In Toolbars
                Dim Element As XmlElement = AddElement(Root, "Toolbar", "Key", Toolbar.Key, "Visible", Toolbar.Visible)
                For Each Tool As ToolBase In Toolbar.Tools
                    AddElement(Element, "Tool", "Key", Tool.Key)
                Next
            Next
            Doc.Save(File)
        End Sub

        ' Replaces all tools and toolbars with those in the file.
        Public Sub LoadFromXml(ByVal File As String)
            Dim Doc As New XmlDocument
            Doc.Load(File)
            For Each Toolbar As UltraToolbar In Toolbars
                Toolbar.Strip.Dispose()
            Next
            Toolbars.Clear()
            Tools.Clear()
            For Each Element As XmlElement In Doc.SelectNodes("/ToolbarsManager/Tool")
                ' Each tool read back becomes a ButtonTool in this stub, and only its key,
                ' shortcut, caption and display style come back; Infragistics' LoadFromXml
                ' restores the saved tools with their own types and settings.
                Dim Tool As New ButtonTool(Element.GetAttribute("Key"))
                Tools.Add(Tool)
                Tool.SharedProps.Shortcut = DirectCast([Enum].Parse(GetType(Shortcut), Element.GetAttribute("Shortcut")), Shortcut)
                Tool.CustomizedCaption = Element.GetAttribute("Caption")
                If Element.HasAttribute("DisplayStyle") Then Tool.CustomizedDisplayStyle = DirectCast([Enum].Parse(GetType(ToolDisplayStyle), Element.GetAttribute("DisplayStyle")), ToolDisplayStyle)
            Next
            For Each Element As XmlElement In Doc.SelectNodes("/ToolbarsManager/Toolbar")
                Dim Toolbar As UltraToolbar = Toolbars.AddToolbar(Element.GetAttribute("Key"))
                Toolbar.Visible = Boolean.Parse(Element.GetAttribute("Visible"))
                For Each ToolElement As XmlElement In Element.SelectNodes("Tool")
                    Toolbar.Tools.AddTool(ToolElement.GetAttribute("Key"))
                Next
            Next
        End Sub

        ' Nothing to hold back: the toolbars are built as tools are added.
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ShowToolbars()
        End Sub
    End Class

    Public Class ToolClickEventArgs
        Inherits EventArgs

        Public ReadOnly Property Tool As ToolBase

        Public Sub New(ByVal Tool As ToolBase)
            Me.Tool = Tool
        End Sub
    End Class

    Public Class SharedProps
        Public Property Shortcut As Shortcut = Shortcut.None
    End Class

    Public MustInherit Class ToolBase
        Friend Manager As UltraToolbarsManager
        Private _CustomizedCaption As String = ""
        Private _CustomizedDisplayStyle As ToolDisplayStyle = ToolDisplayStyle.Default

        Public ReadOnly Property Key As String
        Public ReadOnly Property SharedProps As New SharedProps

        Protected Sub New(ByVal Key As String)
            Me.Key = Key
        End Sub

        Public Property CustomizedCaption As String
            Get
                Return _CustomizedCaption
            End Get
            Set(ByVal value As String)
                _CustomizedCaption = value
                If Manager IsNot Nothing Then Manager.ShowToolbars()
            End Set
        End Property

        Public Property CustomizedDisplayStyle As ToolDisplayStyle
            Get
                Return _CustomizedDisplayStyle
            End Get
            Set(ByVal value As ToolDisplayStyle)
                _CustomizedDisplayStyle = value
                If Manager IsNot Nothing Then Manager.ShowToolbars()
            End Set
        End Property
    End Class

    Public Class ButtonTool
        Inherits ToolBase

        Public Sub New(ByVal Key As String)
            MyBase.New(Key)
        End Sub
    End Class

    ' The manager's tools by key.
    Public Class ToolsCollection
        Inherits KeyedCollection(Of String, ToolBase)
        Private ReadOnly _Manager As UltraToolbarsManager

        Friend Sub New(ByVal Manager As UltraToolbarsManager)
            _Manager = Manager
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal Item As ToolBase) As String
            Return Item.Key
        End Function

        Protected Overrides Sub InsertItem(ByVal Index As Integer, ByVal Item As ToolBase)
            MyBase.InsertItem(Index, Item)
            Item.Manager = _Manager
        End Sub
    End Class

    Public Class UltraToolbarsCollection
        Inherits ReadOnlyCollection(Of UltraToolbar)
        Private ReadOnly _Manager As UltraToolbarsManager

        Friend Sub New(ByVal Manager As UltraToolbarsManager)
            MyBase.New(New List(Of UltraToolbar))
            _Manager = Manager
        End Sub

        Public Function AddToolbar(ByVal Key As String) As UltraToolbar
            Dim Toolbar As New UltraToolbar(_Manager, Key)
            Items.Add(Toolbar)
            _Manager.Attach(Toolbar)
            Return Toolbar
        End Function

        Friend Sub Clear()
            Items.Clear()
        End Sub
    End Class

    Public Class UltraToolbar
        Friend ReadOnly Manager As UltraToolbarsManager
        ''' <summary>
        ''' In this stub every toolbar is a ToolStrip docked at the top of the container, whatever
        ''' side is asked for; an Infragistics UltraToolbar can also dock left, right or bottom, or
        ''' float.
        ''' </summary>
        Friend ReadOnly Strip As New ToolStrip With {.Dock = DockStyle.Top, .GripStyle = ToolStripGripStyle.Hidden}
        Private _Visible As Boolean = True

        Public ReadOnly Property Key As String
        Public ReadOnly Property Tools As ToolbarToolsCollection

        Friend Sub New(ByVal Manager As UltraToolbarsManager, ByVal Key As String)
            Me.Manager = Manager
            Me.Key = Key
            Tools = New ToolbarToolsCollection(Me)
        End Sub

        Public Property Visible As Boolean
            Get
                Return _Visible
            End Get
            Set(ByVal value As Boolean)
                _Visible = value
                Strip.Visible = value
            End Set
        End Property

        ' One button per tool, captioned by its customized caption (else its key).
        Friend Sub Build()
            Strip.Items.Clear()
            For Each Tool As ToolBase In Tools
                Dim Button As New ToolStripButton(If(Tool.CustomizedCaption = "", Tool.Key, Tool.CustomizedCaption)) With {.Tag = Tool}
                If Tool.CustomizedDisplayStyle = ToolDisplayStyle.TextOnlyAlways Then Button.DisplayStyle = ToolStripItemDisplayStyle.Text
                AddHandler Button.Click, AddressOf ButtonClick
                Strip.Items.Add(Button)
            Next
            Strip.Visible = _Visible
        End Sub

        Private Sub ButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            Manager.OnToolClick(DirectCast(DirectCast(sender, ToolStripItem).Tag, ToolBase))
        End Sub
    End Class

    ' The tools on one toolbar: the manager's tools, named by key.
    Public Class ToolbarToolsCollection
        Inherits ReadOnlyCollection(Of ToolBase)
        Private ReadOnly _Toolbar As UltraToolbar

        Friend Sub New(ByVal Toolbar As UltraToolbar)
            MyBase.New(New List(Of ToolBase))
            _Toolbar = Toolbar
        End Sub

        Public Function AddTool(ByVal Key As String) As ToolBase
            Dim Tool As ToolBase = _Toolbar.Manager.Tools(Key)
            Items.Add(Tool)
            _Toolbar.Build()
            Return Tool
        End Function
    End Class

    ' The designer's toolbar dock areas: empty and zero-sized (the toolbars dock in the container itself).
    Public Class UltraToolbarsDockArea
        Inherits Control

        Public Property DockedPosition As DockedPosition
        Public Property ToolbarsManager As UltraToolbarsManager
    End Class

End Namespace
