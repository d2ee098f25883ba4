''' <summary>
''' Checks UDStepSplitter on its own, without a controller. Steps are added by index and text, and
''' NextPosition marks where undo ends and redo begins. SetUndo and SetRedo then fill two parent
''' menus with entries registered with each menu's BarManager. Every entry carries its step index as
''' Tag and calls the one given handler.
''' </summary>
Public Class StepSplitterTests

    <Fact>
    Public Sub SplitsTheStepsAtNextPositionIntoUndoAndRedoEntries()
        ' Five steps with NextPosition 3: steps 0–2 go to undo, newest first, and steps 3–4 go to
        ' redo, oldest first.
        Dim lSplitter As UDStepSplitter = NewSplitter(5, 3)
        Dim lUndo As ParentBarItem = ViewTests.NewParentMenu()
        Dim lRedo As ParentBarItem = ViewTests.NewParentMenu()
        Dim lClicked As New List(Of Integer)
        Dim lHandler As EventHandler = Sub(iSender, iArgs) lClicked.Add(CInt(CType(iSender, BarItem).Tag))
        lSplitter.SetUndo(lUndo, lHandler)
        lSplitter.SetRedo(lRedo, lHandler)

        ' Newest undo step on top; redo steps in the order they are redone.
        Assert.Equal(New String() {"step 2", "step 1", "step 0"}, ViewTests.MenuTexts(lUndo))
        Assert.Equal(New String() {"step 3", "step 4"}, ViewTests.MenuTexts(lRedo))
        Assert.Equal(3, lUndo.Manager.Items.Count)
        Assert.Equal(2, lRedo.Manager.Items.Count)
        ' Redo entry 1 is step 4 and undo entry 0 is step 2, so the clicks record 4, then 2.
        lRedo.Items(1).PerformClick()
        lUndo.Items(0).PerformClick()
        Assert.Equal(New Integer() {4, 2}, lClicked)
    End Sub

    <Fact>
    Public Sub ReusesEntriesAndRemovesThoseLeftOverWhenTheChainShrinks()
        Dim lSplitter As UDStepSplitter = NewSplitter(5, 3)
        Dim lUndo As ParentBarItem = ViewTests.NewParentMenu()
        Dim lRedo As ParentBarItem = ViewTests.NewParentMenu()
        Dim lClicked As New List(Of Integer)
        Dim lHandler As EventHandler = Sub(iSender, iArgs) lClicked.Add(CInt(CType(iSender, BarItem).Tag))
        lSplitter.SetUndo(lUndo, lHandler)
        lSplitter.SetRedo(lRedo, lHandler)
        ' These entries are kept so later checks can tell which objects survive the rebuild.
        Dim lOldestUndo As ToolStripItem = lUndo.Items(2)
        Dim lNewestUndo As ToolStripItem = lUndo.Items(0)
        Dim lFirstRedo As ToolStripItem = lRedo.Items(0)
        Dim lLastRedo As ToolStripItem = lRedo.Items(1)

        ' Two steps with NextPosition 1. The step 0 entry must stay the same object, and the first
        ' redo entry is reused for step 1. Every other entry leaves both its menu and its manager.
        lSplitter = NewSplitter(2, 1)
        lSplitter.SetUndo(lUndo, lHandler)
        lSplitter.SetRedo(lRedo, lHandler)

        Assert.Equal(New String() {"step 0"}, ViewTests.MenuTexts(lUndo))
        Assert.Equal(New String() {"step 1"}, ViewTests.MenuTexts(lRedo))
        Assert.Same(lOldestUndo, lUndo.Items(0))
        Assert.Same(lFirstRedo, lRedo.Items(0))
        Assert.Equal(New BarItem() {lOldestUndo}, lUndo.Manager.Items)
        Assert.Equal(New BarItem() {lFirstRedo}, lRedo.Manager.Items)
        ' Removed entries no longer go to a step.
        lNewestUndo.PerformClick()
        lLastRedo.PerformClick()
        Assert.Empty(lClicked)
    End Sub

    ''' <summary>
    ''' Step i gets the text "step i", so the menu texts show the index directly.
    ''' </summary>
    Private Shared Function NewSplitter(ByVal iSteps As Integer, ByVal iNextPosition As Integer) As UDStepSplitter
        Dim lSplitter As New UDStepSplitter
        For i As Integer = 0 To iSteps - 1
            lSplitter.Add(i, "step " & i)
        Next
        lSplitter.NextPosition = iNextPosition
        Return lSplitter
    End Function
End Class
