Partial Class ApplicationServicesForm
#Region "Windows Form Designer generated code"
	Inherits System.Windows.Forms.Form
	'Required by the Windows Form Designer
   Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Friend WithEvents fxgSelected As C1.Win.C1FlexGrid.C1FlexGrid
	Friend WithEvents fxgAvailable As C1.Win.C1FlexGrid.C1FlexGrid
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ApplicationServicesForm))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.imgApplication = New System.Windows.Forms.ImageList(Me.components)
        Me.btnSelectService = New System.Windows.Forms.Button()
        Me.btnRemoveService = New System.Windows.Forms.Button()
        Me.fxgSelected = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.fxgAvailable = New C1.Win.C1FlexGrid.C1FlexGrid()
        CType(Me.fxgSelected, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fxgAvailable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        '
        'imgApplication
        '
        Me.imgApplication.ImageStream = CType(resources.GetObject("imgApplication.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgApplication.TransparentColor = System.Drawing.Color.Transparent
        Me.imgApplication.Images.SetKeyName(0, "")
        '
        'btnSelectService
        '
        resources.ApplyResources(Me.btnSelectService, "btnSelectService")
        Me.btnSelectService.Image = Global.Zallevia.Framework.Application.My.Resources.Resources.GreaterThanIcon
        Me.btnSelectService.Name = "btnSelectService"
        '
        'btnRemoveService
        '
        resources.ApplyResources(Me.btnRemoveService, "btnRemoveService")
        Me.btnRemoveService.Image = Global.Zallevia.Framework.Application.My.Resources.Resources.LessThanIcon
        Me.btnRemoveService.Name = "btnRemoveService"
        '
        'fxgSelected
        '
        Me.fxgSelected.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        resources.ApplyResources(Me.fxgSelected, "fxgSelected")
        Me.fxgSelected.Name = "fxgSelected"
        Me.fxgSelected.Rows.Count = 1
        Me.fxgSelected.Rows.DefaultSize = 18
        Me.fxgSelected.StyleInfo = resources.GetString("fxgSelected.StyleInfo")
        '
        'fxgAvailable
        '
        Me.fxgAvailable.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        resources.ApplyResources(Me.fxgAvailable, "fxgAvailable")
        Me.fxgAvailable.Name = "fxgAvailable"
        Me.fxgAvailable.Rows.Count = 1
        Me.fxgAvailable.Rows.DefaultSize = 18
        Me.fxgAvailable.StyleInfo = resources.GetString("fxgAvailable.StyleInfo")
        '
        'ApplicationServicesForm
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.fxgAvailable)
        Me.Controls.Add(Me.fxgSelected)
        Me.Controls.Add(Me.btnRemoveService)
        Me.Controls.Add(Me.btnSelectService)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ApplicationServicesForm"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        CType(Me.fxgSelected, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fxgAvailable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents imgApplication As System.Windows.Forms.ImageList
    Friend WithEvents btnSelectService As System.Windows.Forms.Button
    Friend WithEvents btnRemoveService As System.Windows.Forms.Button
#End Region

End Class
