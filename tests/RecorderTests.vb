<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class RecorderTests

    <Fact>
    Public Sub Recording_SavesStepsToEachObjectsChainAndDropsTheRedoTail()
        ' Each test builds its own controller and panel. The panel's CurrentChain shows which
        ' chain the last save or activation selected.
        Dim lController As New UDController
        Dim lPanel As New UndoDropdownPanel With {.Controller = lController}
        Dim lDocA As New TestDocument(lController)
        Dim lDocB As New TestDocument(lController)
        ' Registration gives each document its own chain id.
        Assert.NotEqual(lDocA.ChainID, lDocB.ChainID)

        lDocA.Record("a1")
        lDocA.Record("a2")
        lDocA.Record("a3")
        ' Three saves by A leave A's chain current with three steps.
        Dim lChainA As UDChain = lPanel.CurrentChain
        Assert.Equal(3, lChainA.Count)

        ' Another object's save switches the views to its chain.
        lDocB.Record("b1")
        ' Saving one step on B switches the panel to a different chain, which holds only b1.
        Assert.NotSame(lChainA, lPanel.CurrentChain)
        Assert.Equal(1, lPanel.CurrentChain.Count)

        lDocA.Record("a4")
        ' A's next save brings back the same chain object, not a copy.
        Assert.Same(lChainA, lPanel.CurrentChain)
        ' Trace: a1..a4 give NextPosition 4, and two undos bring it to 2. Recording a5 then drops
        ' a3 and a4, leaving a1, a2, a5 with NextPosition 3.
        lPanel.UNDO_CLICK()
        lPanel.UNDO_CLICK()
        lDocA.Record("a5")
        Assert.Equal(New String() {"a1", "a2", "a5"}, ChainTexts(lChainA))
        Assert.Equal(3, lChainA.NextPosition)
    End Sub

    <Fact>
    Public Sub Restoring_HandsTheAttachedContextToTheObjectAndToDeSerializeStep()
        Dim lController As New UDController
        Dim lPanel As New UndoDropdownPanel With {.Controller = lController}
        Dim lDoc As New TestDocument(lController)
        Dim lDeSerialized As New List(Of UDDeSerializeStepEventArgs)
        ' Collects every argument object the controller raises on restore, so the list can be
        ' compared with what the document received.
        AddHandler lController.DeSerializeStep, Sub(iSender, iArgs) lDeSerialized.Add(iArgs)
        lDoc.Record("one")
        lDoc.Record("two")
        lDoc.Record("three")

        ' Three steps at first. Undo, undo, redo and undo give "two", "one", "two", "one", leaving
        ' step 1 as the next to redo.
        lPanel.UNDO_CLICK()
        Assert.Equal("two", lDoc.Text)
        lPanel.UNDO_CLICK()
        Assert.Equal("one", lDoc.Text)
        lPanel.REDO_CLICK()
        Assert.Equal("two", lDoc.Text)
        lPanel.UNDO_CLICK()
        Assert.Same(lPanel.CurrentChain(1), lPanel.CurrentChain.Redo())
        ' The newest step is on top of the list; picking it goes to that step.
        lPanel.cmbAll.SelectedIndex = 0
        Assert.Equal("three", lDoc.Text)

        Assert.Equal(6, lDoc.Restored.Count)
        ' The document and the event must get the same arguments in the same order.
        Assert.Equal(lDoc.Restored, lDeSerialized)
        Assert.Same(lDoc, lDeSerialized(0).PrimaryObject)
    End Sub

    <Fact>
    Public Sub ChainActivated_ShowsThatObjectsChainOrAnEmptyList()
        Dim lController As New UDController
        Dim lPanel As New UndoDropdownPanel With {.Controller = lController}
        Dim lDocA As New TestDocument(lController)
        Dim lDocB As New TestDocument(lController)
        lDocA.Record("a1")
        lDocA.Record("a2")
        Assert.Equal(2, lPanel.cmbAll.Count)

        ' B has saved nothing, so the list is empty and undo is disabled.
        lDocB.RaisePrimaryActivated()
        Assert.Equal(0, lPanel.cmbAll.Count)
        Assert.False(lPanel.tbbUNDO.Enabled)

        lDocA.RaisePrimaryActivated()
        Assert.Equal(2, lPanel.cmbAll.Count)
        Assert.True(lPanel.tbbUNDO.Enabled)
    End Sub

    ''' <summary>
    ''' Parameters(0) is the text that Record passed as the snapshot's only parameter. The steps
    ''' come in chain order, oldest first.
    ''' </summary>
    Friend Shared Function ChainTexts(ByVal iChain As UDChain) As String()
        Dim lTexts As New List(Of String)
        For Each lStep As UDStepInformation In iChain
            lTexts.Add(lStep.Parameters(0))
        Next
        Return lTexts.ToArray()
    End Function
End Class
