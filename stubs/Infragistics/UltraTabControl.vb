' Stand-in for the Infragistics WinForms controls (UltraTabControl and its tabs and pages),
' written for this program, built on plain WinForms.

Namespace Infragistics.Win.UltraWinTabs

    Public Enum TabLayoutStyle
        [Default]
        SingleRow
        SingleRowEqualWidth
        MultiRow
    End Enum

End Namespace

Namespace Infragistics.Win.UltraWinTabControl

    Public Enum ViewStyle
        [Default]
        Standard
        VisualStudio2005
    End Enum

    Public Class UltraTabPageControl
        Inherits Panel
    End Class

    Public Class UltraTabSharedControlsPage
        Inherits Panel
    End Class

    Public Class UltraTab
        Private _text As String = ""
        Private _tabPage As UltraTabPageControl
        Friend Owner As UltraTabControl

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = If(value, "")
                Owner?.Invalidate()
            End Set
        End Property

        Public Property TabPage As UltraTabPageControl
            Get
                Return _tabPage
            End Get
            Set(value As UltraTabPageControl)
                _tabPage = value
                Owner?.UpdatePages()
            End Set
        End Property
    End Class

    Public Class UltraTabsCollection
        Inherits System.Collections.ObjectModel.Collection(Of UltraTab)

        Private ReadOnly _owner As UltraTabControl

        Friend Sub New(owner As UltraTabControl)
            _owner = owner
        End Sub

        Public Sub AddRange(tabs As UltraTab())
            For Each t In tabs
                Add(t)
            Next
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As UltraTab)
            MyBase.InsertItem(index, item)
            item.Owner = _owner
            _owner.UpdatePages()
        End Sub
    End Class

    Public Class UltraTabControl
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Private Const StripHeight As Integer = 25
        Private _selectedTab As UltraTab

        Public Sub New()
            Tabs = New UltraTabsCollection(Me)
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or
                     ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        End Sub

        Public ReadOnly Property Tabs As UltraTabsCollection
        ''' <summary>
        ''' UseOsThemes, ViewStyle and TabLayoutStyle are only stored, and the headers are always
        ''' drawn as one plain row. Infragistics changes the tab look with them and can wrap tabs
        ''' into several rows.
        ''' </summary>
        Public Property UseOsThemes As DefaultableBoolean
        Public Property ViewStyle As ViewStyle
        Public Property TabLayoutStyle As Global.Infragistics.Win.UltraWinTabs.TabLayoutStyle

        Public Property SharedControlsPage As UltraTabSharedControlsPage
        ' When set, the strip is split into this many equal-width headers.
        Public Property TabsPerRow As Integer

        Public Property SelectedTab As UltraTab
            Get
                Return _selectedTab
            End Get
            Set(value As UltraTab)
                If value IsNot Nothing AndAlso Not Tabs.Contains(value) Then Return
                _selectedTab = value
                UpdatePages()
            End Set
        End Property

        ' Docked pages fill the area under the header strip.
        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Return New Rectangle(0, StripHeight, ClientSize.Width, Math.Max(0, ClientSize.Height - StripHeight))
            End Get
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            UpdatePages()
        End Sub

        Friend Sub UpdatePages()
            If _selectedTab Is Nothing AndAlso Tabs.Count > 0 Then _selectedTab = Tabs(0)
            For Each t In Tabs
                If t.TabPage IsNot Nothing AndAlso t.TabPage.Parent IsNot Me Then Controls.Add(t.TabPage)
            Next
            For Each c As Control In Controls
                If TypeOf c Is UltraTabPageControl Then
                    c.Dock = DockStyle.Fill
                    c.Visible = _selectedTab IsNot Nothing AndAlso _selectedTab.TabPage Is c
                ElseIf TypeOf c Is UltraTabSharedControlsPage Then
                    ' The shared page is simply hidden here. In Infragistics the controls on it
                    ' show on every tab.
                    c.Visible = False
                End If
            Next
            PerformLayout()
            Invalidate()
        End Sub

        Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            UpdatePages()
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            For i = 0 To Tabs.Count - 1
                If GetTabRect(i).Contains(e.Location) Then
                    SelectedTab = Tabs(i)
                    Exit For
                End If
            Next
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            g.DrawLine(SystemPens.ControlDark, 0, StripHeight - 1, ClientSize.Width, StripHeight - 1)
            For i = 0 To Tabs.Count - 1
                Dim r = GetTabRect(i)
                Dim selected = Tabs(i) Is _selectedTab
                g.FillRectangle(If(selected, SystemBrushes.Window, SystemBrushes.ControlLight), r)
                g.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - If(selected, 0, 1))
                TextRenderer.DrawText(g, Tabs(i).Text, Font, r, SystemColors.ControlText,
                                      TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or
                                      TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine)
            Next
        End Sub

        Private Function GetTabRect(index As Integer) As Rectangle
            Dim x As Integer = 0
            For i = 0 To index
                Dim w As Integer
                ' All headers stay in one row, so with more tabs than TabsPerRow, or text wider
                ' than the control, the later headers run past the right edge and cannot be
                ' clicked.
                If TabsPerRow > 0 Then
                    w = ClientSize.Width \ TabsPerRow
                Else
                    w = TextRenderer.MeasureText(Tabs(i).Text, Font).Width + 20
                End If
                If i = index Then Return New Rectangle(x, 2, w, StripHeight - 2)
                x += w
            Next
            Return Rectangle.Empty
        End Function
    End Class

End Namespace
