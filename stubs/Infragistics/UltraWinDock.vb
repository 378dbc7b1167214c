' Stand-in for the Infragistics WinForms controls: the dock manager (Infragistics.Win.UltraWinDock),
' with plain containers for the designer's docking areas and captioned pane windows.
Namespace Infragistics.Win.UltraWinDock

    Public Enum DockedLocation
        DockedLeft
        Floating
    End Enum

    Public Class UltraDockManager
        Inherits Component
        Implements ISupportInitialize

        Public ReadOnly Property DockAreas As New List(Of DockAreaPane)
        Public Property CompressUnpinnedTabs As Boolean
        Public Property HostControl As Control
        Public Property ShowCloseButton As Boolean = True

        Public Sub New(ByVal Container As IContainer)
            Container.Add(Me)
        End Sub

        ' The control panes of all dock areas, in designer order.
        Public ReadOnly Property ControlPanes As ReadOnlyCollection(Of DockableControlPane)
            Get
                Dim Panes As New List(Of DockableControlPane)
                For Each Area As DockAreaPane In DockAreas
                    For Each Pane As DockablePaneBase In Area.Panes
                        If TypeOf Pane Is DockableControlPane Then Panes.Add(DirectCast(Pane, DockableControlPane))
                    Next
                Next
                Return Panes.AsReadOnly()
            End Get
        End Property

        ' Keeps each pane's caption, the height of its window and the width of the docking area.
        Public Sub SaveAsXML(ByVal File As String)
            Dim Doc As New XmlDocument
            Dim Root As XmlElement = AddElement(Doc, "DockManager", "ShowCloseButton", ShowCloseButton)
            For Each Pane As DockableControlPane In ControlPanes
                Dim Element As XmlElement = AddElement(Root, "Pane", "Id", Pane.Id, "Text", Pane.Text)
                Dim Window As DockableWindow = Pane.Window
                If Window IsNot Nothing AndAlso Window.Parent IsNot Nothing Then
                    Element.SetAttribute("Height", Window.Height.ToString())
                    Element.SetAttribute("AreaWidth", Window.Parent.Width.ToString())
                End If
            Next
            Doc.Save(File)
        End Sub

        Public Sub LoadFromXML(ByVal File As String)
            Dim Doc As New XmlDocument
            Doc.Load(File)
            ShowCloseButton = Boolean.Parse(Doc.DocumentElement.GetAttribute("ShowCloseButton"))
            Dim Areas As New List(Of Control)
            For Each Pane As DockableControlPane In ControlPanes
                Dim Element As XmlElement = DirectCast(Doc.SelectSingleNode("/DockManager/Pane[@Id='" & Pane.Id.ToString() & "']"), XmlElement)
                If Element Is Nothing Then Continue For
                Pane.Text = Element.GetAttribute("Text")
                Dim Window As DockableWindow = Pane.Window
                If Window Is Nothing OrElse Window.Parent Is Nothing OrElse Not Element.HasAttribute("Height") Then Continue For
                ' The area lays out once all its windows have their heights, so their ratios survive.
                If Not Areas.Contains(Window.Parent) Then
                    Areas.Add(Window.Parent)
                    Window.Parent.SuspendLayout()
                    Window.Parent.Width = IntAttribute(Element, "AreaWidth")
                End If
                Window.Height = IntAttribute(Element, "Height")
            Next
            For Each Area As Control In Areas
                Area.ResumeLayout(True)
            Next
        End Sub

        ' Nothing to hold back: the windows draw the captions when they paint.
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ' The panes have their controls by now: show their captions.
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            For Each Pane As DockableControlPane In ControlPanes
                If Pane.Window IsNot Nothing Then Pane.Window.Invalidate()
            Next
        End Sub
    End Class

    Public MustInherit Class DockablePaneBase
        Friend ReadOnly Id As Guid

        Protected Sub New(ByVal Id As Guid)
            Me.Id = Id
        End Sub

        Public Property Size As Size
    End Class

    ' A dock area (docked at an edge, or floating) holding panes.
    Public Class DockAreaPane
        Inherits DockablePaneBase

        Public ReadOnly Property DockedLocation As DockedLocation
        Public Property DockedBefore As Guid
        Public Property SelectedTabIndex As Integer
        Public ReadOnly Property Panes As New List(Of DockablePaneBase)

        Public Sub New(ByVal DockedLocation As DockedLocation, ByVal Id As Guid)
            MyBase.New(Id)
            Me.DockedLocation = DockedLocation
        End Sub
    End Class

    ' A pane showing one control; its Text is the caption of the window that holds the control.
    Public Class DockableControlPane
        Inherits DockablePaneBase
        Private _Text As String = ""

        ' The other arguments name the pane's floating and docked parent areas and its index there;
        ' here the order of the areas' Panes places it.
        Public Sub New(ByVal Id As Guid, ByVal FloatingParentId As Guid, ByVal FloatingIndex As Integer, ByVal DockedParentId As Guid, ByVal DockedIndex As Integer)
            MyBase.New(Id)
        End Sub

        Public Property Control As Control
        Public Property OriginalControlBounds As Rectangle

        Public Property Text As String
            Get
                Return _Text
            End Get
            Set(ByVal value As String)
                _Text = value
                If Window IsNot Nothing Then Window.Invalidate()
            End Set
        End Property

        Friend ReadOnly Property Window As DockableWindow
            Get
                If Control Is Nothing Then Return Nothing
                Return TryCast(Control.Parent, DockableWindow)
            End Get
        End Property
    End Class

    ' Holds one pane's control below an 18-pixel caption showing the pane's Text.
    Public Class DockableWindow
        Inherits Control
        Private Const CaptionHeight As Integer = 18

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
        End Sub

        Public Property Owner As UltraDockManager

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim Caption As New Rectangle(0, 0, ClientSize.Width, CaptionHeight)
            e.Graphics.FillRectangle(SystemBrushes.ActiveCaption, Caption)
            If Owner Is Nothing Then Return
            For Each Pane As DockableControlPane In Owner.ControlPanes
                If Pane.Window Is Me Then
                    Caption.Inflate(-3, 0)
                    TextRenderer.DrawText(e.Graphics, Pane.Text, Font, Caption, SystemColors.ActiveCaptionText, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
                End If
            Next
        End Sub

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            For Each Child As Control In Controls
                Child.SetBounds(0, CaptionHeight, ClientSize.Width, Math.Max(0, ClientSize.Height - CaptionHeight))
            Next
        End Sub
    End Class

    ' Stacks its DockableWindows top to bottom, filling its height in the ratio of their heights,
    ' with a 5-pixel gap below each window and at the right edge (as the designer lays them out).
    Public Class WindowDockingArea
        Inherits Control
        Private Const Gap As Integer = 5

        Public Property Owner As UltraDockManager

        Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
            MyBase.OnLayout(e)
            Dim Total As Integer = 0
            For Each Window As Control In Controls
                Total += Math.Max(1, Window.Height)
            Next
            Dim Free As Integer = Math.Max(0, ClientSize.Height - Gap * (Controls.Count - 1))
            Dim Top As Integer = 0
            Dim Sum As Integer = 0
            For i As Integer = 0 To Controls.Count - 1
                Sum += Math.Max(1, Controls(i).Height)
                Dim Bottom As Integer = CInt(CLng(Free) * Sum \ Total) + Gap * i
                Controls(i).SetBounds(0, Top, Math.Max(0, ClientSize.Width - Gap), Math.Max(1, Bottom - Top))
                Top = Bottom + Gap
            Next
        End Sub
    End Class

    ' The designer's unpinned-tab strips and auto-hide host: plain (empty) containers.
    Public Class UnpinnedTabArea
        Inherits Control

        Public Property Owner As UltraDockManager
    End Class

    Public Class AutoHideControl
        Inherits Control

        Public Property Owner As UltraDockManager
    End Class

End Namespace
