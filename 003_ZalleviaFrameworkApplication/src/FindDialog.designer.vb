Partial Friend Class FindDialog
    Inherits System.Windows.Forms.Form

    Private _genericFind As Zallevia.Framework.Application.GenericFind
    Private _zalleviaApplication As Zallevia.Framework.Application.ZalleviaApplication
    Private _userCredentials As Zallevia.Framework.DataServices.UserCredentials
    Private _dataAction As Zallevia.Framework.DataServices.DataAction
    Private _entityName As String
    Private _findMode As Zallevia.Framework.Application.FindMode
    Private _additionalFilter As String = StringShifter.ShiftChars("")
    Private _selectedId As Long
    Private _selectedValue As String
    Private _filterText As String
    Private _displayText As String
    Private _emptyTable As DataTable
    Private _operatorsTable As DataTable
    Private _defaultValues As DataTable
    Private _booleanValues As DataTable
    Private _searchFilters As List(Of Zallevia.Framework.Application.SearchFilter)

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not _components Is Nothing Then
            _components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents uTabFind As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents UltraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents flexField As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents flexResults As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents cboOperator1 As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cboField1 As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents lblOperator As System.Windows.Forms.Label
    Friend WithEvents lblField As System.Windows.Forms.Label
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents cboOperator2 As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cboField2 As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cboOperator3 As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cboField3 As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cboOperator4 As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cboField4 As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cboOperator5 As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cboField5 As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents uTabPageFilter As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents uTabPageField As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents uTabPageResult As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents cboValue1 As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cboValue2 As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cboValue3 As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cboValue4 As Infragistics.Win.UltraWinGrid.UltraCombo
    Friend WithEvents cboValue5 As Infragistics.Win.UltraWinGrid.UltraCombo
End Class
