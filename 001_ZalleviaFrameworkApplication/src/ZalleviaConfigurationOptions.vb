Public Class ZalleviaConfigurationOptions
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Designer setup must run here, before the dialog is shown or configured.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Public Sub Config(ByVal Application As ValroVan)
    End Sub
End Class
