Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl

''' <summary>
''' This class shows a Undo/Redo button with a dropdown button for selecting a specific undo/redo step
''' </summary>
Public Class UndoDropdownPanel

    Inherits com.sap.bi.et.wad.ui.Forms.UserControl

    ''' <summary>
    ''' store the given Controller locally
    ''' </summary>
    Protected WithEvents oController As UDController
    ''' <summary>
    ''' Copy of the chain's NextPosition taken in the last SetData; the dropdown index it selects is
    ''' computed from it.
    ''' </summary>
    Protected oChainNextPosition As Integer
    Friend WithEvents oChain As UDChain
    ''' <summary>
    ''' True while SetData sets the selection itself, so cmbAll_SelectedIndexChanged does not move
    ''' the chain in response.
    ''' </summary>
    Private mUpdating As Boolean = False
    Protected omnuREDO As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Protected omnuUNDO As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
    Protected otbbREDO As com.sap.bi.et.wad.ui.Forms.ToolBarButton
    Protected otbbUNDO As com.sap.bi.et.wad.ui.Forms.ToolBarButton

#Region " Member Variables "
    ''' <summary>
    ''' Holds the step texts from the last SetData and fills the undo and redo parent menus from
    ''' them.
    ''' </summary>
    Dim mStepSplitter As New UDStepSplitter
#End Region ' Member Variables

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' store the given Controller locally
    ''' </summary>
    Public Property Controller() As UDController
        Set(ByVal Value As UDController)
            ' Assigning rewires the ChainSwitched handler; the panel shows a chain only once the
            ' controller raises ChainSwitched.
            Me.oController = Value
        End Set
        Get
            Return Me.oController
        End Get
    End Property

    ''' <summary>
    ''' store the given ISA locally
    ''' </summary>
    Private Sub ChainSwitched(ByVal obj As Object, ByVal isa As UDChain) Handles oController.ChainSwitched

        Me.CurrentChain = isa
    End Sub

    ''' <summary>
    ''' store the given Chain locally
    ''' </summary>
    Friend Property CurrentChain() As UDChain
        Get
            Return Me.oChain
        End Get
        Set(ByVal val As UDChain)

            ' Reassigning the same chain does nothing, so call SetData to force a rebuild.
            If val Is Me.oChain Then
                Exit Property
            End If

            ' Through WithEvents this also moves the ChainChanged handler to the new chain, or
            ' detaches it for Nothing.
            Me.oChain = val
            ' store the new Chain
            Me.SetData(Me.oChain)

        End Set
    End Property

    ''' <summary>
    ''' Proxy for SetData
    ''' </summary>
    Public Sub OnChainChanged(ByVal iSender As Object) Handles oChain.ChainChanged
        Me.SetData(CType(iSender, UDChain))
    End Sub

    ''' <summary>
    ''' Set the items in this ListBox according to the steps in the ISA
    ''' </summary>
    ''' <param name="iChain">the ISA to use</param>
    Friend Sub SetData(ByVal iChain As UDChain)

        ' Cleared first so every call rebuilds the list; a Nothing chain leaves it empty.
        Me.cmbAll.Clear()

        ' Without a chain every linked button and menu is disabled; the optional ones are skipped
        ' when not assigned.
        If iChain Is Nothing Then
            Me.tbbREDO.Enabled = False
            Me.tbbUNDO.Enabled = False
            If Not Me.omnuREDO Is Nothing Then Me.omnuREDO.Enabled = Me.tbbREDO.Enabled
            If Not Me.omnuUNDO Is Nothing Then Me.omnuUNDO.Enabled = Me.tbbUNDO.Enabled
            If Not Me.otbbREDO Is Nothing Then Me.otbbREDO.Enabled = Me.tbbREDO.Enabled
            If Not Me.otbbUNDO Is Nothing Then Me.otbbUNDO.Enabled = Me.tbbUNDO.Enabled
            If Not Me.opmnuREDO Is Nothing Then Me.opmnuREDO.Enabled = Me.tbbREDO.Enabled
            If Not Me.opmnuUNDO Is Nothing Then Me.opmnuUNDO.Enabled = Me.tbbUNDO.Enabled

            Exit Sub

        Else
            Me.oChainNextPosition = iChain.NextPosition

            Dim counting As Integer = -1
            Dim stepInfo As UDStepInformation

            Dim highlighting As Drawing.Color

            mStepSplitter.Reset()

            ' Items are inserted at index 0, so the dropdown lists the newest step first: the step
            ' counted as k ends up at index Count - 1 - k.
            For Each stepInfo In iChain
                counting += 1

                If counting = iChain.NextPosition - 1 Then
                    highlighting = Drawing.Color.YellowGreen
                ElseIf counting < iChain.NextPosition Then
                    highlighting = Drawing.Color.Gainsboro
                Else
                    highlighting = Drawing.Color.Beige
                End If
                ' The same text is shown in the dropdown and in the undo and redo menus.
                Dim operationText As String = BExTextServices.ReplaceSAPParameters(stepInfo.OperationText, stepInfo.Parameters)
                Me.cmbAll.Add(0, New com.sap.bi.et.wad.ui.Controls.BExComboItem(stepInfo.UserPosition.ToString, MakeUserString(stepInfo, operationText), highlighting), stepInfo.UserPosition.ToString)

                mStepSplitter.Add(stepInfo.UserPosition, MakeUserString(stepInfo, operationText))
            Next

            mUpdating = True

            ' Selects the step just before NextPosition. Example: 5 steps and NextPosition 3 give
            ' index 2, which is the step counted as 2. With NextPosition 0 nothing is selected.
            If Me.oChainNextPosition > 0 Then
                Me.cmbAll.SelectedIndex = Me.cmbAll.Count - Me.oChainNextPosition
            End If
            ' Must be set before SetRedo and SetUndo, which split the steps at this position.
            mStepSplitter.NextPosition = oChainNextPosition
            mUpdating = False

            ' Example: 5 steps at NextPosition 5 disable redo. Undo needs NextPosition above 1, so
            ' the first step is never undone from here.
            Me.tbbREDO.Enabled = oChain.NextPosition < oChain.Count
            Me.tbbUNDO.Enabled = oChain.NextPosition > 1

            ' The external menus and buttons mirror the panel's own buttons and are left alone
            ' when not assigned.
            If Not Me.omnuREDO Is Nothing Then Me.omnuREDO.Enabled = Me.tbbREDO.Enabled
            If Not Me.omnuUNDO Is Nothing Then Me.omnuUNDO.Enabled = Me.tbbUNDO.Enabled

            'PR 6514
            If Not Me.otbbREDO Is Nothing Then Me.otbbREDO.Enabled = Me.tbbREDO.Enabled
            If Not Me.otbbUNDO Is Nothing Then Me.otbbUNDO.Enabled = Me.tbbUNDO.Enabled

            If Not Me.opmnuREDO Is Nothing Then Me.opmnuREDO.Enabled = Me.tbbREDO.Enabled
            If Not Me.opmnuUNDO Is Nothing Then Me.opmnuUNDO.Enabled = Me.tbbUNDO.Enabled

            ' Populate the complete Mneu
            mStepSplitter.SetRedo(Me.opmnuREDO, AddressOf Me.redoclicked)
            ' Each call returns without effect when its parent menu is not set.
            mStepSplitter.SetUndo(Me.opmnuUNDO, AddressOf Me.undoclicked)
        End If


    End Sub

    ''' <summary>
    ''' let the UDStepInformation construct the displayed string
    ''' </summary>
    Friend Shared Function MakeUserString(ByVal iStepInfo As UDStepInformation, ByVal iStr As String) As String
        ' Example: an OperationTypeID whose ToString is "7" and the text "Move" give "7 Move".
        Return iStepInfo.OperationTypeID.ToString() + " " + iStr
    End Function

    ''' <summary>
    ''' Convenience function for setting the 'REDO' Menu
    ''' </summary>
    Private Property mnuRedo() As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
        Get
            Return Me.omnuREDO
        End Get
        Set(ByVal Value As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem)
            Me.omnuREDO = Value
        End Set
    End Property

    ''' <summary>
    ''' Convenience function for setting the 'UNDO' Menu
    ''' </summary>
    Private Property mnuUNDO() As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
        Get
            Return Me.omnuUNDO
        End Get
        Set(ByVal Value As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem)
            Me.omnuUNDO = Value
        End Set
    End Property


    ''' <summary>
    ''' Convenience function for setting the 'REDO' Button
    ''' </summary>
    Public Property ToolbarButtonREDO() As com.sap.bi.et.wad.ui.Forms.ToolBarButton
        Get
            Return Me.otbbREDO
        End Get
        Set(ByVal Value As com.sap.bi.et.wad.ui.Forms.ToolBarButton)
            Me.otbbREDO = Value
        End Set
    End Property

    ''' <summary>
    ''' Convenience function for setting the 'UNDO' Button
    ''' </summary>
    Public Property ToolbarButtonUNDO() As com.sap.bi.et.wad.ui.Forms.ToolBarButton
        Get
            Return Me.otbbUNDO
        End Get
        Set(ByVal Value As com.sap.bi.et.wad.ui.Forms.ToolBarButton)
            Me.otbbUNDO = Value
        End Set
    End Property

    Protected WithEvents opmnuREDO As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem
    ''' <summary>
    ''' provide access to the 'REDO' menu
    ''' </summary>
    Public Property pmnuREDO() As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem
        Get
            Return Me.opmnuREDO
        End Get
        Set(ByVal Value As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem)
            Me.opmnuREDO = Value
            If Me.opmnuREDO IsNot Nothing Then
                Me.opmnuREDO.ImageList = BExSharedImageList.SmallImageList
                Me.opmnuREDO.ImageIndex = 149
            End If
        End Set
    End Property

    Protected WithEvents opmnuUNDO As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem
    ''' <summary>
    ''' provide access to the 'UNDO' menu
    ''' </summary>
    Public Property pmnuUNDO() As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem
        Get
            Return Me.opmnuUNDO
        End Get
        Set(ByVal Value As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem)
            Me.opmnuUNDO = Value

            If Me.opmnuUNDO IsNot Nothing Then
                Me.opmnuUNDO.ImageList = BExSharedImageList.SmallImageList
                Me.opmnuUNDO.ImageIndex = 152
            End If
        End Set
    End Property

    ''' <summary>
    ''' Backward compatibility. Don't use it!
    ''' </summary>
    Public Sub UNDO_CLICK()
        ' The handlers ignore sender and e, so Nothing is passed.
        btnUndo_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Backward compatibility. Don't use it!
    ''' </summary>
    Public Sub REDO_CLICK()
        btnRedo_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' undo the last change
    ''' </summary>
    Private Sub btnUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not Me.oChain Is Nothing Then
            Me.oChain.Undo(False)
        End If
    End Sub

    ''' <summary>
    ''' redo the last change
    ''' </summary>
    Private Sub btnRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not Me.oChain Is Nothing Then
            Me.oChain.Redo(False)
        End If
    End Sub

    ''' <summary>
    ''' switch the ISA to the selected state
    ''' </summary>
    Private Sub cmbAll_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAll.SelectedIndexChanged
        If Not Me.mUpdating Then
            ' Turns the dropdown index back into a chain position. Example: with 5 items, index 0
            ' (the newest) gives position 4.
            Me.oChain.GotoPosition(Me.cmbAll.Count - Me.cmbAll.SelectedIndex - 1)
        End If
    End Sub

    ''' <summary>
    ''' This handler replaces the splitter, so entries from a SetData run before Load are gone until
    ''' the next SetData.
    ''' </summary>
    Private Sub UndoDropdownPanel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ToolBar1.ImageList = BExSharedImageList.SmallImageList
        Me.tbbUNDO.ImageIndex = 152
        Me.tbbREDO.ImageIndex = 149
        'NEW PR 6514 :
        mStepSplitter = New UDStepSplitter
    End Sub
    ''' <summary>
    ''' tbbALL is hidden and has no branch here, so its clicks do nothing.
    ''' </summary>
    Private Sub ToolBar1_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        If e.Button Is Me.tbbREDO Then
            btnRedo_Click(Nothing, Nothing)
        ElseIf e.Button Is Me.tbbUNDO Then
            btnUndo_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub opmnuREDO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opmnuREDO.Click
        If Not Me.oChain Is Nothing Then Me.oChain.Redo(False)
    End Sub

    Private Sub opmnuUNDO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opmnuUNDO.Click
        If Not Me.oChain Is Nothing Then Me.oChain.Undo(False)
    End Sub


    Friend Sub redoclicked(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.oChain Is Nothing Then
            ' Tag holds the step position stored by SetRedo. The sender must be a BarItem, or the
            ' cast throws.
            Me.oChain.GotoPosition(CInt(CType(sender, Syncfusion.Windows.Forms.Tools.XPMenus.BarItem).Tag))
        End If
    End Sub

    Friend Sub undoclicked(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.oChain Is Nothing Then
            ' Same as redoclicked, with the Tag stored by SetUndo.
            Me.oChain.GotoPosition(CInt(CType(sender, Syncfusion.Windows.Forms.Tools.XPMenus.BarItem).Tag))
        End If
    End Sub


End Class

''' <summary>
''' Keeps an ordered list of string and their step. The meanig of the 'ordered' is that the step is used as index
''' </summary>
Friend Class UDStepSplitter

#Region "Instance Variables"
    ''' <summary>
    ''' Each entry is an Object array {position As Integer, text As String} in Add order; 30 is only
    ''' the starting capacity.
    ''' </summary>
    Private mList As New ArrayList(30) 'We size it by an estimated initial capacity.
    ''' <summary>
    ''' Steps with a position below this go to the undo menu and the rest to the redo menu. Reset
    ''' leaves it unchanged.
    ''' </summary>
    Private mPosition As Integer
#End Region

    Public Property NextPosition() As Integer
        Get
            Return Me.mPosition
        End Get
        Set(ByVal Value As Integer)
            Me.mPosition = Value
        End Set
    End Property

    ''' <summary>
    ''' Deletes all the enties in the list
    ''' </summary>
    Friend Sub Reset()
        Me.mList.Clear()
    End Sub

    ''' <summary>
    ''' Add a keyvalue pair
    ''' </summary>
    ''' <param name="iPos">Postion value</param>
    ''' <param name="iStr">the corresponding Step key</param>
    Friend Sub Add(ByVal iPos As Integer, ByVal iStr As String)
        Me.mList.Add(New Object() {iPos, iStr})
    End Sub

    ''' <summary>
    '''  Set the values of the given redo menu only from the current step 'mPosition'. The position number is set as TAG (we need it for the redo later on)
    ''' </summary>
    ''' <param name="iParentMenu">the menu to update</param>
    Friend Sub SetRedo(ByVal iParentMenu As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem, _
                             ByVal iClicked As EventHandler)

        If Not iParentMenu Is Nothing Then
            ' Get the internal postion netween the menu and the stack
            Dim cPos As Integer = 0
            Dim vals() As Object
            Dim menuItem As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem

            ' Update the children of the Parent
            If iParentMenu Is Nothing OrElse iParentMenu.Items Is Nothing Then
                Log.Debug.Assert(False, "Snap Shot : ParentMenu empty", "")
            End If

            ' Existing menu items are reused in order, and only newly created ones get a Click
            ' handler, so every item in this menu must have been created here.
            For Each vals In Me.mList
                If CType(vals(0), Integer) >= Me.mPosition Then
                    If cPos >= iParentMenu.Items.Count Then
                        menuItem = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
                    Else
                        menuItem = iParentMenu.Items(cPos)
                    End If
                    menuItem.Text = CType(vals(1), String)
                    menuItem.Tag = vals(0) ' We store the step(Integer) in the Tag
                    ' increment the position
                    If cPos >= iParentMenu.Items.Count Then
                        ' A new item is registered with the Manager as well as added to the
                        ' parent, and both must be undone on removal.
                        iParentMenu.Manager.Items.Add(menuItem)
                        iParentMenu.Items.Add(menuItem)
                        AddHandler menuItem.Click, iClicked
                    End If
                    cPos += 1

                End If
            Next

            ' Delete the rest
            If iParentMenu Is Nothing OrElse iParentMenu.Items Is Nothing Then
                Log.Debug.Assert(False, "Snap Shot : ParentMenu empty", "")
            End If
            ' cPos does not advance; the loop relies on RemoveItem shrinking Items until its Count
            ' equals cPos.
            While cPos < iParentMenu.Items.Count
                menuItem = iParentMenu.Items(cPos)
                iParentMenu.RemoveItem(menuItem)
                iParentMenu.Manager.Items.Remove(menuItem)
                RemoveHandler menuItem.Click, iClicked

            End While
        End If

    End Sub

    Friend Sub SetUndo(ByVal iParentMenu As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem, _
                             ByVal iClicked As EventHandler)

        If iParentMenu Is Nothing Then Return
        ' Get the internal postion netween the menu and the stack
        Dim cPos As Integer = 0
        Dim vals() As Object
        Dim menuItem As Syncfusion.Windows.Forms.Tools.XPMenus.BarItem

        ' Update the children of the Parent
        For Each vals In Me.mList
            ' Undo items fill the menu from the bottom up: the oldest step takes the last slot and
            ' new items are inserted at the top, so the newest undo step is listed first.
            If CType(vals(0), Integer) < Me.mPosition Then
                If cPos >= iParentMenu.Items.Count Then
                    menuItem = New Syncfusion.Windows.Forms.Tools.XPMenus.BarItem
                Else
                    menuItem = iParentMenu.Items(iParentMenu.Items.Count - cPos - 1)
                End If
                menuItem.Text = CType(vals(1), String)
                menuItem.Tag = vals(0) ' We store the step(Integer) in the Tag
                ' increment the position
                If cPos >= iParentMenu.Items.Count Then
                    iParentMenu.Manager.Items.Add(menuItem)
                    iParentMenu.Items.Insert(0, menuItem)
                    AddHandler menuItem.Click, iClicked
                End If
                cPos += 1
            End If

        Next

        ' Delete the rest
        While cPos < iParentMenu.Items.Count
            ' Filled items occupy the last cPos slots, so surplus items are removed from just
            ' above them.
            menuItem = iParentMenu.Items(iParentMenu.Items.Count - cPos - 1)
            iParentMenu.RemoveItem(menuItem)
            iParentMenu.Manager.Items.Remove(menuItem)
            RemoveHandler menuItem.Click, iClicked
        End While
    End Sub
End Class
