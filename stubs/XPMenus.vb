' Stand-in for Syncfusion's XPMenus, which can't be had: bar items built on Windows Forms'
' ToolStripMenuItem, so that they show in a MenuStrip and a person can click them.
Namespace Syncfusion.Windows.Forms.Tools.XPMenus

    Public Class BarItem
        Inherits ToolStripMenuItem
    End Class

    ''' <summary>
    ''' A bar item whose child items drop down from it.
    ''' </summary>
    Public Class ParentBarItem
        Inherits BarItem

        Private mImageList As ImageList
        Private mImageIndex As Integer = -1

        ''' <summary>The BarManager that the child items are registered with.</summary>
        Public Property Manager() As BarManager

        Public ReadOnly Property Items() As ToolStripItemCollection
            Get
                Return DropDownItems
            End Get
        End Property

        Public Sub RemoveItem(ByVal iItem As BarItem)
            DropDownItems.Remove(iItem)
        End Sub

        Public Property ImageList() As ImageList
            Get
                Return mImageList
            End Get
            Set(ByVal Value As ImageList)
                mImageList = Value
                ShowImage()
            End Set
        End Property

        Public Shadows Property ImageIndex() As Integer
            Get
                Return mImageIndex
            End Get
            Set(ByVal Value As Integer)
                mImageIndex = Value
                ShowImage()
            End Set
        End Property

        Private Sub ShowImage()
            If mImageList IsNot Nothing AndAlso mImageIndex >= 0 AndAlso mImageIndex < mImageList.Images.Count Then
                Image = mImageList.Images(mImageIndex)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Keeps every bar item of a menu.
    ''' </summary>
    Public Class BarManager
        Public ReadOnly Property Items() As New List(Of BarItem)
    End Class

End Namespace
