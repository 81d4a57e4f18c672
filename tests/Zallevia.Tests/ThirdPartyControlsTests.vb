Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports Infragistics.Win.UltraWinTabControl
Imports Xunit

''' <summary>
''' Drives the stand-ins for the ComponentOne grid and the Infragistics tab control (stubs/) the way
''' the framework's forms do: the application and service lists (ApplicationsForm,
''' ApplicationServicesForm), the find dialog's field list and its tabs (FindDialog).
''' </summary>
Public Class ThirdPartyControlsTests

    ''' <summary>A flex grid whose header can be clicked from the test, as the user clicks it.</summary>
    Private Class ClickableFlexGrid
        Inherits C1FlexGrid

        Public Sub ClickHeader(ByVal col As Integer)
            OnColumnHeaderMouseClick(New DataGridViewCellMouseEventArgs(col, -1, 5, 5, New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)))
        End Sub
    End Class

    Private Shared Function Column(ByVal grid As C1FlexGrid, ByVal col As Integer) As Object()
        Dim values As New List(Of Object)
        For row As Integer = 1 To grid.Rows.Count - 1
            values.Add(grid(row, col))
        Next
        Return values.ToArray()
    End Function

    <Fact>
    Public Sub FlexGridListsSortsAndChecksRowsAsTheServiceListsUseIt()
        Using form As New Form()
            Dim grid As New ClickableFlexGrid()
            form.Controls.Add(grid)
            grid.Rows.Count = 1
            grid.SelectionMode = SelectionModeEnum.ListBox
            grid.Rows(0)(3) = "Name"
            grid.AddItem(New Object() {Nothing, 12L, 0, "Reports", True, "", Nothing})
            grid.AddItem(New Object() {Nothing, 7L, 0, "archive", False, "", Nothing})
            grid.AddItem(New Object() {Nothing, 9L, 0, "Mail", True, "", Nothing})
            grid.Cols(4).DataType = GetType(Boolean)
            Dim sorts As New List(Of SortColEventArgs)
            AddHandler grid.AfterSort, Sub(sender As Object, e As SortColEventArgs) sorts.Add(e)
            form.Show()

            ' Row 0 is the header: three items make four rows, and its cells are the captions.
            Assert.Equal(4, grid.Rows.Count)
            Assert.Equal("Name", grid.Cols(3).Caption)

            ' Sorting from code orders the rows and raises no AfterSort, so OK stays disabled.
            grid.Sort(SortFlags.Ascending, grid.Cols(3).Index)
            Assert.Equal(New Object() {"archive", "Mail", "Reports"}, Column(grid, 3))
            Assert.Empty(sorts)

            Assert.Equal(CheckEnum.None, grid.GetCellCheck(0, 4))
            Assert.Equal(CheckEnum.Unchecked, grid.GetCellCheck(1, 4))
            Assert.Equal(CheckEnum.Checked, grid.GetCellCheck(2, 4))

            ' The find dialog's field list: ticked rows first, the others keeping their order.
            grid.Cols(4).Sort = SortFlags.Descending
            grid.Sort(SortFlags.UseColSort, 4)
            Assert.Equal(New Object() {"Mail", "Reports", "archive"}, Column(grid, 3))

            ' A click on a header sorts that column and raises AfterSort.
            grid.ClickHeader(1)
            Assert.Equal(New Object() {7L, 9L, 12L}, Column(grid, 1))
            Dim sorted As SortColEventArgs = Assert.Single(sorts)
            Assert.Equal(1, sorted.Col)
            Assert.Equal(SortFlags.Ascending, sorted.Order)

            ' Moving the selected rows out, bottom up, as MoveSelectedRows does.
            grid.Rows(1).Selected = False
            grid.Rows(2).Selected = True
            grid.Rows(3).Selected = True
            For row As Integer = grid.Rows.Count - 1 To 1 Step -1
                If grid.Rows(row).Selected Then grid.RemoveItem(row)
            Next
            Assert.Equal(2, grid.Rows.Count)
            Assert.Equal(7L, grid(1, 1))
        End Using
    End Sub

    <Fact>
    Public Sub TabControlReportsTheChosenTabByIndexAndKey()
        Using form As New Form()
            Dim tabs As New UltraTabControl()
            Dim sharedPage As New UltraTabSharedControlsPage()
            Dim filterPage As New UltraTabPageControl()
            Dim fieldPage As New UltraTabPageControl()
            Dim resultPage As New UltraTabPageControl()
            CType(tabs, ISupportInitialize).BeginInit()
            tabs.Controls.Add(sharedPage)
            tabs.Controls.Add(filterPage)
            tabs.Controls.Add(fieldPage)
            tabs.Controls.Add(resultPage)
            tabs.SharedControlsPage = sharedPage
            Dim filterTab As New UltraTab()
            filterTab.Key = "Filter"
            filterTab.TabPage = filterPage
            Dim fieldTab As New UltraTab()
            fieldTab.Key = "Field"
            fieldTab.TabPage = fieldPage
            Dim resultTab As New UltraTab()
            resultTab.Key = "Result"
            resultTab.TabPage = resultPage
            tabs.Tabs.AddRange(New UltraTab() {filterTab, fieldTab, resultTab})
            form.Controls.Add(tabs)
            CType(tabs, ISupportInitialize).EndInit()
            resultPage.Tab.Text = "Results"

            Dim selected As New List(Of String)
            Dim active As New List(Of String)
            AddHandler tabs.SelectedTabChanged, Sub(sender As Object, e As SelectedTabChangedEventArgs) selected.Add(e.Tab.Index & ":" & e.Tab.Key)
            AddHandler tabs.ActiveTabChanged, Sub(sender As Object, e As ActiveTabChangedEventArgs) active.Add(e.Tab.Key)
            form.Show()

            ' Building and showing raise nothing; the shared page is not a tab.
            Assert.Empty(selected)
            Assert.Equal(3, tabs.TabPages.Count)
            Assert.Equal("Filter", tabs.SelectedTab.Key)

            tabs.SelectedTab = tabs.Tabs("Result")
            Assert.Equal(New String() {"2:Result"}, selected.ToArray())
            Assert.Equal(New String() {"Result"}, active.ToArray())
            Assert.Equal("Results", tabs.SelectedTab.Text)

            ' The tab strip cannot switch to a disabled tab, and can once it is enabled again.
            tabs.Tabs("Field").Enabled = False
            tabs.SelectedIndex = 1
            Assert.Equal("Result", tabs.SelectedTab.Key)
            tabs.Tabs("Field").Enabled = True
            tabs.SelectedIndex = 1
            Assert.Equal(New String() {"2:Result", "1:Field"}, selected.ToArray())
        End Using
    End Sub

End Class
