' Shows an undo chain as a drop-down list of steps with Undo and Redo buttons, and keeps optional
' menu items and toolbar buttons in step with them. A controller announces the active chain
' through ChainSwitched, which sets CurrentChain. The chain's own ChainChanged event rebuilds the
' list through SetData. Button clicks, the public UNDO_CLICK and REDO_CLICK calls, and picking a
' list entry all act on the chain. The chain then raises ChainChanged, which redraws the form.
Imports com.sap.bi.et.wad.ui.Controls
Imports com.sap.bi.et.wad.ui.Forms
Imports com.sap.bi.et.common
Imports com.sap.bi.et.wad.ui

Public Class UndoDropdownDark
    Inherits Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Controller/Chain coupling"
    ''' <summary>
    ''' Declared WithEvents, so assigning a new controller through the Controller property moves the
    ''' ChainSwitched handler to that controller.
    ''' </summary>
    Protected WithEvents oController As UDController

    Public Property Controller() As UDController
        Get
            Return oController
        End Get
        Set(ByVal Value As UDController)
            oController = Value
        End Set

    End Property

    Private Sub ChainSwitched(ByVal obj As Object, ByVal isa As UDChain) Handles oController.ChainSwitched
        CurrentChain = isa
    End Sub


    Friend WithEvents oChain As UDChain
    ''' <summary>
    ''' The setter rebuilds only when a different chain object is assigned. Changes inside the same
    ''' chain reach the form through OnChainChanged instead.
    ''' </summary>
    Friend Property CurrentChain() As UDChain
        Get
            Return oChain
        End Get
        Set(ByVal Value As UDChain)
            If Value IsNot oChain Then
                oChain = Value
                SetData(oChain)
            End If
        End Set
    End Property

    Public Sub OnChainChanged(ByVal iSender As Object) Handles oChain.ChainChanged
        SetData(CType(iSender, UDChain))
    End Sub

#End Region

#Region "Form Behaviour & Declaration"
    ''' <summary>
    ''' Always clears the list first. For a Nothing chain the list stays empty and the enabled state
    ''' of the buttons is left as it was.
    ''' </summary>
    Friend Sub SetData(ByVal iChain As UDChain)
        cmbAll.Clear()

        If iChain IsNot Nothing Then
            oChainNextPosition = iChain.NextPosition
            Dim lStepInfo As UDStepInformation
            Dim lText As String
            Dim lColor As Color
            Dim lIndex As Integer = -1
            Dim lObj As Object
            For Each lObj In iChain
                lIndex = lIndex + 1
                lStepInfo = CType(lObj, UDStepInformation)
                ' The step just before NextPosition is the current one and is shown in
                ' YellowGreen. Earlier steps, which can be undone, are Gainsboro, and later steps,
                ' which can be redone, are Beige.
                If lIndex = iChain.NextPosition - 1 Then
                    lColor = Color.YellowGreen
                ElseIf lIndex < iChain.NextPosition Then
                    lColor = Color.Gainsboro
                Else
                    lColor = Color.Beige
                End If

                lText = BExTextServices.ReplaceSAPParameters(lStepInfo.OperationText, lStepInfo.Parameters)
                ' Inserting at index 0 reverses the order, so the newest step ends up at the top
                ' of the list.
                cmbAll.Add(0, New BExComboItem(lStepInfo.UserPosition.ToString(), UndoDropdownPanel.MakeUserString(lStepInfo, lText), lColor), lStepInfo.UserPosition.ToString)
            Next
            ' mUpdating stops cmbAll_SelectedIndexChanged from moving the chain while the
            ' selection is being set from code.
            mUpdating = True
            If oChainNextPosition > 0 Then
                ' Selects the current step. With 5 steps and NextPosition 3, index 5 - 3 = 2 is
                ' selected, which holds chain step 2, the YellowGreen entry.
                cmbAll.SelectedIndex = cmbAll.Count - oChainNextPosition
            End If
            mUpdating = False
            ' Redo needs a step after the current one. Undo needs NextPosition above 1, so the
            ' first step is never undone from here.
            btnRedo.Enabled = oChain.NextPosition < oChain.Count
            btnUndo.Enabled = oChain.NextPosition > 1
            If omnuREDO IsNot Nothing Then
                omnuREDO.Enabled = btnRedo.Enabled
            End If
            If omnuUNDO IsNot Nothing Then
                omnuUNDO.Enabled = btnUndo.Enabled
            End If
            If otbbREDO IsNot Nothing Then
                otbbREDO.Enabled = btnRedo.Enabled
            End If
            If otbbUNDO IsNot Nothing Then
                otbbUNDO.Enabled = btnUndo.Enabled
            End If
        End If
    End Sub

    Public Property mnuRedo As Forms.MenuItem
        Get
            Return omnuREDO
        End Get
        Set(ByVal Value As Forms.MenuItem)
            omnuREDO = Value
        End Set
    End Property
    Public Property mnuUNDO As Forms.MenuItem
        Get
            Return omnuUNDO
        End Get
        Set(ByVal Value As Forms.MenuItem)
            omnuUNDO = Value
        End Set
    End Property
    Public Property tbbRedo As Forms.ToolBarButton
        Get
            Return otbbREDO
        End Get
        Set(ByVal Value As Forms.ToolBarButton)
            otbbREDO = Value
        End Set
    End Property

    Public Property tbbUNDO As Forms.ToolBarButton
        Get
            Return otbbUNDO
        End Get
        Set(ByVal Value As Forms.ToolBarButton)
            otbbUNDO = Value
        End Set
    End Property

    ''' <summary>
    ''' Lets a host menu or toolbar run the same path as the form's Undo button.
    ''' </summary>
    Public Sub UNDO_CLICK()
        btnUndo_Click(Nothing, Nothing)
    End Sub

    Public Sub REDO_CLICK()
        btnRedo_Click(Nothing, Nothing)
    End Sub

    Private Sub btnUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUndo.Click
        If oChain IsNot Nothing Then
            oChain.Undo(False)
        End If
    End Sub

    Private Sub btnRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRedo.Click
        If oChain IsNot Nothing Then
            oChain.Redo(False)
        End If
    End Sub

    Private Sub cmbAll_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAll.SelectedIndexChanged
        If Not mUpdating Then
            ' Turns a list index back into a chain position, undoing the reversed order. With 5
            ' items, picking index 0 goes to position 4, the newest step.
            oChain.GotoPosition(cmbAll.Count - cmbAll.SelectedIndex - 1)
        End If
    End Sub

    Protected oChainNextPosition As Integer
    Dim mUpdating As Boolean = False
    Protected omnuREDO As Forms.MenuItem
    Protected omnuUNDO As Forms.MenuItem
    Protected otbbREDO As Forms.ToolBarButton
    Protected otbbUNDO As Forms.ToolBarButton

#End Region
    Private Sub UndoDropdownDark_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Me.btnRedo.Image = Common.BExSharedImageList.SmallImageList.Images(149)
        Me.btnUndo.Image = Common.BExSharedImageList.SmallImageList.Images(152)
    End Sub
End Class
