''' <summary>
''' Two documents, the undo views given one controller, and the menus the panel fills.
''' </summary>
Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' The panel, the dropdown, the dialog and both documents all get this one controller, so they
    ''' all see the same chains and receive the same save and activation calls.
    ''' </summary>
    Private ReadOnly mController As New UDController
    Private ReadOnly mDocuments As New List(Of TextDocument)
    ''' <summary>
    ''' Set only by the text boxes' Enter handlers. The Record button and the dialog button use it
    ''' to pick the document they act on.
    ''' </summary>
    Private mActive As TextDocument
    ''' <summary>
    ''' Made once and shown again by each ShowDialog call, so it keeps its controller between
    ''' openings.
    ''' </summary>
    Private ReadOnly mDark As New UndoDropdownDark

    Public Sub New()
        Text = "WADSnapShots example"
        ClientSize = New Size(420, 250)

        ' The two parent items are registered with one BarManager and placed in the strip, and the
        ' panel fills their drop-down entries with steps.
        Dim lBarManager As New BarManager
        Dim lUndoMenu As New ParentBarItem With {.Text = "Undo", .Manager = lBarManager}
        Dim lRedoMenu As New ParentBarItem With {.Text = "Redo", .Manager = lBarManager}
        lBarManager.Items.Add(lUndoMenu)
        lBarManager.Items.Add(lRedoMenu)
        Dim lMenuStrip As New MenuStrip
        lMenuStrip.Items.AddRange(New ToolStripItem() {lUndoMenu, lRedoMenu})

        Dim lPanel As New UndoDropdownPanel With {.Location = New Point(10, 35), .Width = 400}
        lPanel.Controller = mController
        lPanel.pmnuUNDO = lUndoMenu
        lPanel.pmnuREDO = lRedoMenu
        Dim lDropdown As New UndoDropdown With {.Location = New Point(10, 75), .Width = 400}
        lDropdown.Controller = mController
        mDark.Controller = mController

        ' With x = 10 + 205 * i, the two boxes sit at 10 and 215, each 195 wide, so they leave a
        ' 10-pixel gap.
        For i As Integer = 0 To 1
            Dim lBox As New TextBox With {.Location = New Point(10 + 205 * i, 115), .Width = 195, .Text = "Document " & (i + 1).ToString()}
            Dim lDocument As New TextDocument(lBox, mController)
            ' lDocument is declared inside the loop, so each lambda captures its own document
            ' rather than the last one.
            AddHandler lBox.Enter, Sub(sender, e) mActive = lDocument
            mDocuments.Add(lDocument)
            Controls.Add(lBox)
        Next

        Dim lRecord As New Button With {.Text = "Record step", .Location = New Point(10, 150), .Width = 195}
        ' Records the active box's current text as a new step on that document's chain.
        AddHandler lRecord.Click, Sub(sender, e) mActive.RecordStep()
        Dim lShowDark As New Button With {.Text = "Undo / Redo dialog…", .Location = New Point(215, 150), .Width = 195}
        AddHandler lShowDark.Click, AddressOf ShowDark

        Controls.AddRange(New Control() {lPanel, lDropdown, lRecord, lShowDark, lMenuStrip})
        MainMenuStrip = lMenuStrip
    End Sub

    ''' <summary>
    ''' Each document's first step is its starting text; the views are loaded by now.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        ' Runs after the constructor has attached the views, so each starting text becomes step
        ' one of its chain and shows up in them.
        For Each lDocument As TextDocument In mDocuments
            lDocument.RecordStep()
        Next
        ' Focusing the first box raises Enter. That sets mActive and activates document 1's chain,
        ' so the views start on it.
        mDocuments(0).Box.Focus()
    End Sub

    Private Sub ShowDark(ByVal sender As Object, ByVal e As EventArgs)
        ' Activates the active document's chain with the controller before the modal dialog opens.
        mActive.RaisePrimaryActivated()
        mDark.ShowDialog(Me)
    End Sub
End Class
