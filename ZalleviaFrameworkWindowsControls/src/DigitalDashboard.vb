' The dashboard namespace that EntityListView.Mode and State take their types from; the
' designer writes both as Zallevia.Framework.DigitalDashboard.
Namespace Global.Zallevia.Framework.DigitalDashboard

    ''' <summary>
    ''' Whether a dashboard component runs or is being laid out. -1 stands for "not on a dashboard".
    ''' </summary>
    Public Enum DashboardMode
        Run = 0
        Design = 1
    End Enum

    ''' <summary>
    ''' How a dashboard component is shown. -1 stands for "not on a dashboard".
    ''' </summary>
    Public Enum ComponentState
        Normal = 0
        Minimized = 1
        Maximized = 2
    End Enum

End Namespace
