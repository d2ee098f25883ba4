' Stand-in for the com.sap.bi.et.wad.ui.Forms assembly, which can't be had: each class is the
' Windows Forms class of its name.
Namespace com.sap.bi.et.wad.ui.Forms

    Public Class UserControl
        Inherits System.Windows.Forms.UserControl
    End Class

    Public Class Form
        Inherits System.Windows.Forms.Form
    End Class

    Public Class Button
        Inherits System.Windows.Forms.Button
    End Class

    Public Class Panel
        Inherits System.Windows.Forms.Panel
    End Class

    Public Class ToolBar
        Inherits System.Windows.Forms.ToolBar
    End Class

    Public Class ToolBarButton
        Inherits System.Windows.Forms.ToolBarButton
    End Class

    Public Class MenuItem
        Inherits System.Windows.Forms.MenuItem
    End Class

End Namespace
