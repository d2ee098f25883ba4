' Stand-in for the com.sap.bi.et.wad.ui.Controls assembly, which can't be had: a combo item with
' its own colour and the combo box that draws such items.
Namespace com.sap.bi.et.wad.ui.Controls

    Public Class BExComboItem
        Public ReadOnly Key As String
        Public ReadOnly Text As String
        Public ReadOnly Color As Color

        Public Sub New(ByVal iKey As String, ByVal iText As String, ByVal iColor As Color)
            Key = iKey
            Text = iText
            Color = iColor
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' A ComboBox of BExComboItem, each drawn with its text on its colour.
    ''' </summary>
    Public Class BExImageListBox
        Inherits ComboBox

        Public Sub Clear()
            Items.Clear()
        End Sub

        Public Sub Add(ByVal iIndex As Integer, ByVal iItem As BExComboItem, ByVal iKey As String)
            Items.Insert(iIndex, iItem)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            If e.Index < 0 OrElse e.Index >= Items.Count Then
                e.DrawBackground()
                Return
            End If
            Dim lItem As BExComboItem = CType(Items(e.Index), BExComboItem)
            Using lBack As New SolidBrush(lItem.Color)
                e.Graphics.FillRectangle(lBack, e.Bounds)
            End Using
            TextRenderer.DrawText(e.Graphics, lItem.Text, e.Font, e.Bounds, Color.Black, TextFormatFlags.VerticalCenter)
            e.DrawFocusRectangle()
        End Sub
    End Class

End Namespace
