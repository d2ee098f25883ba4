''' <summary>
''' Drives the example form end to end with Show and DoEvents. The first document's starting text
''' must be its one listed step. The first button records the edited text as the newest entry, and
''' UNDO_CLICK must put the starting text back.
''' </summary>
Public Class ExampleTests

    <Fact>
    Public Sub Example_RecordsTheActiveBoxAndTheViewsPutItsTextBack()
        Using lForm As New WADSnapShotsExample.MainForm
            lForm.Show()
            Application.DoEvents()
            Dim lBox As TextBox = lForm.Controls.OfType(Of TextBox)().First()
            Dim lPanel As UndoDropdownPanel = lForm.Controls.OfType(Of UndoDropdownPanel)().First()
            ' The first document is active and its starting text is its first step.
            Assert.Equal(1, lPanel.cmbAll.Count)

            lBox.Text = "changed"
            lForm.Controls.OfType(Of Button)().First().PerformClick()
            Assert.EndsWith("Text: changed", lPanel.cmbAll.Items(0).ToString())
            lPanel.UNDO_CLICK()
            Assert.Equal("Document 1", lBox.Text)
        End Using
    End Sub
End Class
