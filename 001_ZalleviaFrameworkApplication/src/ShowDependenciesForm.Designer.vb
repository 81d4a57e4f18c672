<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShowDependenciesForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents flexDependencies As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents picEntity As System.Windows.Forms.PictureBox
    Friend WithEvents lblWaiting As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ShowDependenciesForm))
        Me.flexDependencies = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.lblWaiting = New System.Windows.Forms.Label
        Me.picEntity = New System.Windows.Forms.PictureBox
        CType(Me.flexDependencies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picEntity, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'flexDependencies
        '
        Me.flexDependencies.AllowEditing = False
        resources.ApplyResources(Me.flexDependencies, "flexDependencies")
        Me.flexDependencies.ExtendLastCol = True
        Me.flexDependencies.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.flexDependencies.Name = "flexDependencies"
        Me.flexDependencies.Rows.Count = 3
        Me.flexDependencies.Rows.DefaultSize = 18
        Me.flexDependencies.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.flexDependencies.StyleInfo = resources.GetString("flexDependencies.StyleInfo")
        Me.flexDependencies.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Silver
        '
        'lblWaiting
        '
        resources.ApplyResources(Me.lblWaiting, "lblWaiting")
        Me.lblWaiting.Name = "lblWaiting"
        '
        'picEntity
        '
        resources.ApplyResources(Me.picEntity, "picEntity")
        Me.picEntity.Name = "picEntity"
        Me.picEntity.TabStop = False
        '
        'ShowDependenciesForm
        '
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.picEntity)
        Me.Controls.Add(Me.flexDependencies)
        Me.Controls.Add(Me.lblWaiting)
        Me.MinimizeBox = False
        Me.Name = "ShowDependenciesForm"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        CType(Me.flexDependencies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picEntity, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
