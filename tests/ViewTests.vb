''' <summary>
''' Drives each of the three views against a real controller and a TestDocument. Each test wires the
''' view's menus or toolbar buttons, records steps, then moves through them by buttons, list
''' selection and menu entries. It checks the document's text, the list's order and colours, and
''' which controls are enabled. The helpers at the end are shared with StepSplitterTests.
''' </summary>
Public Class ViewTests

    <Fact>
    Public Sub Panel_ListsTheStepsAndMovesThroughThemFromButtonsListAndMenus()
        Dim lController As New UDController
        Using lForm As New Form
            Dim lPanel As New UndoDropdownPanel
            lForm.Controls.Add(lPanel)
            lForm.Show()
            Dim lUndo As ParentBarItem = NewParentMenu()
            Dim lRedo As ParentBarItem = NewParentMenu()
            Dim lTbbUndo As New com.sap.bi.et.wad.ui.Forms.ToolBarButton
            Dim lTbbRedo As New com.sap.bi.et.wad.ui.Forms.ToolBarButton
            ' The links are set before any step is saved, so the first save already fills them.
            lPanel.Controller = lController
            lPanel.pmnuUNDO = lUndo
            lPanel.pmnuREDO = lRedo
            lPanel.ToolbarButtonUNDO = lTbbUndo
            lPanel.ToolbarButtonREDO = lTbbRedo
            Dim lDoc As New TestDocument(lController)
            lDoc.Record("one")
            lDoc.Record("two")
            lDoc.Record("three")
            ' Newest first, and selection 0 marks the newest step as current.
            Assert.Equal(New String() {"1 Set three", "1 Set two", "1 Set one"}, ListTexts(lPanel.cmbAll))
            Assert.Equal(0, lPanel.cmbAll.SelectedIndex)
            ' Indexes into the shared small image list.
            Assert.Equal(152, lPanel.tbbUNDO.ImageIndex)
            Assert.Equal(149, lPanel.tbbREDO.ImageIndex)

            lPanel.UNDO_CLICK()
            Assert.Equal("two", lDoc.Text)
            Assert.Equal(1, lPanel.cmbAll.SelectedIndex)
            ' After one undo, row 0 ("three", now on the redo side) is Beige, the current row 1
            ' ("two") YellowGreen, and row 2 ("one") Gainsboro.
            Assert.Equal(New Color() {Color.Beige, Color.YellowGreen, Color.Gainsboro}, ListColors(lPanel.cmbAll))
            ' Uses And rather than AndAlso, so all four Enabled values are read.
            Assert.True(lPanel.tbbREDO.Enabled And lTbbRedo.Enabled And lRedo.Enabled And lTbbUndo.Enabled)
            Assert.Equal(New String() {"1 Set three"}, MenuTexts(lRedo))
            Assert.Equal(New String() {"1 Set two", "1 Set one"}, MenuTexts(lUndo))

            ' Undo entry 1 is "Set one", so one click goes straight to that step. With only the
            ' first step left, every undo link turns off.
            lUndo.Items(1).PerformClick()
            Assert.Equal("one", lDoc.Text)
            Assert.False(lTbbUndo.Enabled Or lUndo.Enabled)
            ' Clicking the parent redo item itself redoes one step.
            lRedo.PerformClick()
            Assert.Equal("two", lDoc.Text)
            lRedo.Items(0).PerformClick()
            Assert.Equal("three", lDoc.Text)
            ' Once the newest step is current, nothing is left on the redo side.
            Assert.Empty(MenuTexts(lRedo))
        End Using
    End Sub

    <Fact>
    Public Sub Dropdown_ListsTheStepsAndMovesThroughThemFromButtonsListAndMenus()
        Dim lController As New UDController
        Using lForm As New Form
            Dim lView As New UndoDropdown
            lForm.Controls.Add(lView)
            lForm.Show()
            Dim lUndo As ParentBarItem = NewParentMenu()
            Dim lRedo As ParentBarItem = NewParentMenu()
            lView.Controller = lController
            ' This view takes its menus through pmnuUndo and pmnuRedo.
            lView.pmnuUndo = lUndo
            lView.pmnuRedo = lRedo
            Dim lDoc As New TestDocument(lController)
            lDoc.Record("one")
            lDoc.Record("two")
            lDoc.Record("three")
            Assert.Equal(New String() {"1 Set three", "1 Set two", "1 Set one"}, ListTexts(lView.cmbAll))
            Assert.Equal(0, lView.cmbAll.SelectedIndex)

            lView.btnUndo.PerformClick()
            Assert.Equal("two", lDoc.Text)
            Assert.Equal(New Color() {Color.Beige, Color.YellowGreen, Color.Gainsboro}, ListColors(lView.cmbAll))
            Assert.True(lView.btnRedo.Enabled And lRedo.Enabled)
            Assert.Equal(New String() {"1 Set three"}, MenuTexts(lRedo))
            Assert.Equal(New String() {"1 Set two", "1 Set one"}, MenuTexts(lUndo))

            lRedo.Items(0).PerformClick()
            Assert.Equal("three", lDoc.Text)
            ' Picking the oldest row restores "one", leaving only "Set one" on the undo side.
            lView.cmbAll.SelectedIndex = 2
            Assert.Equal("one", lDoc.Text)
            Assert.Equal(New String() {"1 Set one"}, MenuTexts(lUndo))
            ' At the first step the undo click leaves the text at "one", so the redo that follows
            ' gives "two".
            lUndo.PerformClick()
            lView.btnRedo.PerformClick()
            Assert.Equal("two", lDoc.Text)
        End Using
    End Sub

    <Fact>
    Public Sub Dark_ListsTheStepsUndoesMirrorsItsLinksAndCloses()
        Dim lController As New UDController
        Using lDark As New UndoDropdownDark
            ' The dialog mirrors its state onto a plain MenuItem and ToolBarButton given as links.
            Dim lMnuUndo As New com.sap.bi.et.wad.ui.Forms.MenuItem
            Dim lTbbRedo As New com.sap.bi.et.wad.ui.Forms.ToolBarButton
            lDark.Controller = lController
            lDark.mnuUNDO = lMnuUndo
            lDark.tbbRedo = lTbbRedo
            lDark.Show()
            Dim lDoc As New TestDocument(lController)
            lDoc.Record("one")
            lDoc.Record("two")
            Assert.Equal(New String() {"1 Set two", "1 Set one"}, ListTexts(lDark.cmbAll))
            Assert.Equal(0, lDark.cmbAll.SelectedIndex)
            ' There is nothing to redo yet, so the linked redo button is off.
            Assert.False(lTbbRedo.Enabled)

            lDark.btnUndo.PerformClick()
            Assert.Equal("one", lDoc.Text)
            Assert.Equal(1, lDark.cmbAll.SelectedIndex)
            ' Undo reaches the first step, which disables the linked undo item and enables the
            ' linked redo button.
            Assert.False(lMnuUndo.Enabled)
            Assert.True(lTbbRedo.Enabled)
            lDark.REDO_CLICK()
            Assert.Equal("two", lDoc.Text)

        End Using

        ' Close is clicked once the dialog runs; a later tick cancels it, so a broken Close fails.
        Using lDialog As New UndoDropdownDark, lTimer As New Timer With {.Interval = 50}
            Dim lTicks As Integer = 0
            ' At 50 ms a tick, tick 40 comes about 2 s after start. Close on a modal form returns
            ' Cancel, so OK shows that Button1 ended the dialog.
            AddHandler lTimer.Tick, Sub()
                                        lTicks += 1
                                        If lTicks = 1 Then lDialog.Button1.PerformClick()
                                        If lTicks = 40 Then lDialog.Close()
                                    End Sub
            lTimer.Start()
            Assert.Equal(DialogResult.OK, lDialog.ShowDialog())
            Assert.False(lDialog.Visible)
        End Using
    End Sub

    Friend Shared Function NewParentMenu() As ParentBarItem
        ' Each menu gets its own BarManager, so its registered entries can be counted apart from
        ' the other menu's.
        Return New ParentBarItem With {.Manager = New BarManager}
    End Function

    Friend Shared Function MenuTexts(ByVal iMenu As ParentBarItem) As String()
        Dim lTexts As New List(Of String)
        For Each lItem As ToolStripItem In iMenu.Items
            lTexts.Add(lItem.Text)
        Next
        Return lTexts.ToArray()
    End Function

    Private Shared Function ListTexts(ByVal iList As ComboBox) As String()
        Dim lTexts As New List(Of String)
        For Each lItem As Object In iList.Items
            ' For BExComboItem, ToString returns its Text.
            lTexts.Add(lItem.ToString())
        Next
        Return lTexts.ToArray()
    End Function

    Private Shared Function ListColors(ByVal iList As ComboBox) As Color()
        Dim lColors As New List(Of Color)
        ' Every item is cast to BExComboItem, so any other item type would throw
        ' InvalidCastException.
        For Each lItem As com.sap.bi.et.wad.ui.Controls.BExComboItem In iList.Items
            lColors.Add(lItem.Color)
        Next
        Return lColors.ToArray()
    End Function
End Class
