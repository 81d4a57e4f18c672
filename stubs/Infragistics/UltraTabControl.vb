' Stand-in for the Infragistics tab control (namespace Infragistics.Win.UltraWinTabControl), which no
' package registry serves. It is not the vendor's code: UltraTabControl is a Windows Forms TabControl
' whose pages are UltraTabPageControl (a TabPage), described by UltraTab objects in Tabs, in the
' order of Tabs. A tab that is not Enabled cannot be chosen by the user; a tab that is not Visible
' has its page taken out of the control. Choosing a tab raises SelectedTabChanged and then
' ActiveTabChanged; nothing is raised while the designer builds the control (BeginInit/EndInit)
' or adds the tabs. The shared controls page is kept aside: it is not shown as a tab.

Imports System.ComponentModel

Namespace UltraWinTabControl

    Public Enum ViewStyle
        [Default] = 0
        Standard = 1
    End Enum

    Public Class UltraTabControl
        Inherits TabControl
        Implements ISupportInitialize

        Private ReadOnly m_tabs As UltraTabsCollection
        Private m_sharedControlsPage As UltraTabSharedControlsPage
        Private m_initializing As Integer
        Private m_selectingInCode As Boolean
        Private m_lastTab As UltraTab

        ''' <summary>Raised after another tab has been chosen.</summary>
        Public Event SelectedTabChanged(ByVal sender As Object, ByVal e As SelectedTabChangedEventArgs)
        ''' <summary>Raised after another tab has become the active one (same moment as SelectedTabChanged).</summary>
        Public Event ActiveTabChanged(ByVal sender As Object, ByVal e As ActiveTabChangedEventArgs)

        Public Sub New()
            m_tabs = New UltraTabsCollection(Me)
        End Sub

        Public ReadOnly Property Tabs() As UltraTabsCollection
            Get
                Return m_tabs
            End Get
        End Property

        ''' <summary>The chosen tab, or Nothing; setting it shows that tab's page.</summary>
        Public Shadows Property SelectedTab() As UltraTab
            Get
                Return m_tabs.FindByPage(MyBase.SelectedTab)
            End Get
            Set(ByVal value As UltraTab)
                If value Is Nothing OrElse value.TabPage Is Nothing Then Exit Property
                m_selectingInCode = True
                Try
                    MyBase.SelectedTab = value.TabPage
                Finally
                    m_selectingInCode = False
                End Try
                ' A TabControl without a window may change its tab without raising any event.
                RaiseIfTabChanged()
            End Set
        End Property

        Public Property SharedControlsPage() As UltraTabSharedControlsPage
            Get
                Return m_sharedControlsPage
            End Get
            Set(ByVal value As UltraTabSharedControlsPage)
                m_sharedControlsPage = value
            End Set
        End Property

        Public Shadows Property Appearance() As Global.Infragistics.Win.Appearance = New Global.Infragistics.Win.Appearance()
        Public Property ClientAreaAppearance() As Global.Infragistics.Win.Appearance = New Global.Infragistics.Win.Appearance()
        Public Property ViewStyle() As Global.Infragistics.Win.UltraWinTabControl.ViewStyle
        Public Property UseOsThemes() As DefaultableBoolean
        Public Property SupportThemes() As Boolean = True

        Friend ReadOnly Property Initializing() As Boolean
            Get
                Return m_initializing > 0
            End Get
        End Property

        ''' <summary>Puts the pages of the visible tabs into the control, in the order of Tabs.</summary>
        Friend Sub ArrangePages()
            m_initializing += 1
            Try
                Dim position As Integer = 0
                For Each tab As UltraTab In m_tabs
                    If tab.TabPage Is Nothing Then Continue For
                    Dim index As Integer = TabPages.IndexOf(tab.TabPage)
                    If Not tab.Visible Then
                        If index >= 0 Then TabPages.Remove(tab.TabPage)
                        Continue For
                    End If
                    If index <> position Then
                        If index >= 0 Then TabPages.Remove(tab.TabPage)
                        TabPages.Insert(position, tab.TabPage)
                    End If
                    position += 1
                Next
            Finally
                m_initializing -= 1
            End Try
            If m_initializing = 0 Then m_lastTab = SelectedTab
        End Sub

        Protected Overrides Function CreateControlsInstance() As Control.ControlCollection
            Return New PageCollection(Me)
        End Function

        Protected Overrides Sub OnSelecting(ByVal e As TabControlCancelEventArgs)
            MyBase.OnSelecting(e)
            If m_selectingInCode OrElse m_initializing > 0 OrElse e.TabPage Is Nothing Then Exit Sub
            Dim tab As UltraTab = m_tabs.FindByPage(e.TabPage)
            If tab IsNot Nothing AndAlso Not tab.Enabled Then e.Cancel = True
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            RaiseIfTabChanged()
        End Sub

        Private Sub RaiseIfTabChanged()
            If m_initializing > 0 Then Exit Sub
            Dim tab As UltraTab = SelectedTab
            If tab Is m_lastTab Then Exit Sub
            m_lastTab = tab
            If tab Is Nothing Then Exit Sub
            RaiseEvent SelectedTabChanged(Me, New SelectedTabChangedEventArgs(tab))
            RaiseEvent ActiveTabChanged(Me, New ActiveTabChangedEventArgs(tab))
        End Sub

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_initializing += 1
        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
            m_initializing = Math.Max(0, m_initializing - 1)
            If m_initializing = 0 Then m_lastTab = SelectedTab
        End Sub

        ''' <summary>Takes tab pages as a TabControl does, and keeps the shared controls page aside.</summary>
        Private Class PageCollection
            Inherits TabControl.ControlCollection

            Private ReadOnly m_owner As UltraTabControl

            Public Sub New(ByVal owner As UltraTabControl)
                MyBase.New(owner)
                m_owner = owner
            End Sub

            Public Overrides Sub Add(ByVal value As Control)
                Dim sharedPage As UltraTabSharedControlsPage = TryCast(value, UltraTabSharedControlsPage)
                If sharedPage IsNot Nothing Then
                    If m_owner.SharedControlsPage Is Nothing Then m_owner.SharedControlsPage = sharedPage
                    Exit Sub
                End If
                MyBase.Add(value)
            End Sub
        End Class
    End Class

    ''' <summary>The tabs of an UltraTabControl, in order.</summary>
    Public Class UltraTabsCollection
        Implements IEnumerable

        Private ReadOnly m_owner As UltraTabControl
        Private ReadOnly m_list As New List(Of UltraTab)

        Friend Sub New(ByVal owner As UltraTabControl)
            m_owner = owner
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraTab
            Get
                Return m_list(index)
            End Get
        End Property

        ''' <summary>The tab with this key (case ignored).</summary>
        Default Public ReadOnly Property Item(ByVal key As String) As UltraTab
            Get
                For Each tab As UltraTab In m_list
                    If String.Equals(tab.Key, key, StringComparison.OrdinalIgnoreCase) Then Return tab
                Next
                Throw New ArgumentException("There is no tab with key '" & key & "'.", "key")
            End Get
        End Property

        Friend Function IndexOf(ByVal tab As UltraTab) As Integer
            Return m_list.IndexOf(tab)
        End Function

        ''' <summary>Adds tabs; a tab without a page gets a new one.</summary>
        Public Sub AddRange(ByVal tabs() As UltraTab)
            For Each tab As UltraTab In tabs
                If tab.TabPage Is Nothing Then tab.TabPage = New UltraTabPageControl()
                tab.Owner = m_owner
                m_list.Add(tab)
            Next
            m_owner.ArrangePages()
        End Sub

        Friend Function FindByPage(ByVal page As TabPage) As UltraTab
            If page Is Nothing Then Return Nothing
            For Each tab As UltraTab In m_list
                If tab.TabPage Is page Then Return tab
            Next
            Return Nothing
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_list.GetEnumerator()
        End Function
    End Class

    ''' <summary>One tab: its key, its text and the page it shows.</summary>
    Public Class UltraTab
        Private m_tabPage As UltraTabPageControl
        Private m_text As String = ""
        Private m_enabled As Boolean = True
        Private m_visible As Boolean = True

        Friend Property Owner() As UltraTabControl

        Public Property Key() As String = ""

        ''' <summary>Position of the tab in its control's Tabs, or -1.</summary>
        Public ReadOnly Property Index() As Integer
            Get
                If Owner Is Nothing Then Return -1
                Return Owner.Tabs.IndexOf(Me)
            End Get
        End Property

        Public Property TabPage() As UltraTabPageControl
            Get
                Return m_tabPage
            End Get
            Set(ByVal value As UltraTabPageControl)
                m_tabPage = value
                If value IsNot Nothing Then
                    value.Tab = Me
                    If m_text.Length = 0 Then m_text = value.Text Else value.Text = m_text
                    value.Enabled = m_enabled
                End If
            End Set
        End Property

        Public Property Text() As String
            Get
                Return m_text
            End Get
            Set(ByVal value As String)
                m_text = If(value, "")
                If m_tabPage IsNot Nothing Then m_tabPage.Text = m_text
            End Set
        End Property

        ''' <summary>False keeps the user from choosing the tab and disables its page.</summary>
        Public Property Enabled() As Boolean
            Get
                Return m_enabled
            End Get
            Set(ByVal value As Boolean)
                m_enabled = value
                If m_tabPage IsNot Nothing Then m_tabPage.Enabled = value
            End Set
        End Property

        ''' <summary>False takes the tab and its page out of the control.</summary>
        Public Property Visible() As Boolean
            Get
                Return m_visible
            End Get
            Set(ByVal value As Boolean)
                m_visible = value
                If Owner IsNot Nothing Then Owner.ArrangePages()
            End Set
        End Property
    End Class

    ''' <summary>The page of one tab.</summary>
    Public Class UltraTabPageControl
        Inherits TabPage

        Private m_tab As UltraTab

        ''' <summary>The tab that shows this page.</summary>
        Public Property Tab() As UltraTab
            Get
                Return m_tab
            End Get
            Friend Set(ByVal value As UltraTab)
                m_tab = value
            End Set
        End Property
    End Class

    ''' <summary>The page whose controls every tab shows; kept, but not shown as a tab.</summary>
    Public Class UltraTabSharedControlsPage
        Inherits Panel
    End Class

    Public Class SelectedTabChangedEventArgs
        Inherits EventArgs

        Private ReadOnly m_tab As UltraTab

        Public Sub New(ByVal tab As UltraTab)
            m_tab = tab
        End Sub

        Public ReadOnly Property Tab() As UltraTab
            Get
                Return m_tab
            End Get
        End Property
    End Class

    Public Class ActiveTabChangedEventArgs
        Inherits EventArgs

        Private ReadOnly m_tab As UltraTab

        Public Sub New(ByVal tab As UltraTab)
            m_tab = tab
        End Sub

        Public ReadOnly Property Tab() As UltraTab
            Get
                Return m_tab
            End Get
        End Property
    End Class

End Namespace
