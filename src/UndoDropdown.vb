Option Explicit On 

Imports Syncfusion.Windows.Forms.Tools
Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.BExControls2
Imports com.sap.bi.et.wad.ui.Controls
Imports com.sap.bi.et.wad.ui.Forms

''' <summary>
''' Undo/redo drop-down showing the steps of the current chain.
''' </summary>
''' <workfile>UndoDropdown.vb</workfile>
''' <remarks>UndoDropdown.</remarks>
''' <implements>None.</implements>
Public Class UndoDropdown

	Public Sub New()
	    MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

#Region " Declarations "
	''' <summary>
	''' The Controller.
	''' </summary>
	''' <remarks></remarks>
    Protected WithEvents oController As UDController
    ''' <summary>
    ''' </summary>
    Protected oChainNextPosition As Integer
#End Region

#Region " Properties "
	' Property: Controller
    Public Property [Controller]() As UDController
        Get
            Return Me.oController
        End Get
        Set(ByVal value As UDController)
            Me.oController = value
        End Set
    End Property
	' Function: Called after the process switches the chain. Show the chain's currentposition.
	' Permission: Private
	' Parameters: ByVal obj As Object, ByVal isa As UDChain
	Private Sub ChainSwitched(ByVal obj As Object, ByVal isa As UDChain) Handles oController.ChainSwitched

		' Going through CurrentChain refreshes the list only when the chain actually differs.
		Me.CurrentChain = isa
	End Sub

    Friend WithEvents oChain As UDChain
    ''' <summary>
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property CurrentChain() As UDChain
        Get
            Return oChain
        End Get
        Set(ByVal Value As UDChain)
            ' Assigning the same chain again does not refresh. Assigning a new one moves the
            ' ChainChanged handler to it through WithEvents.
            If (Not Value Is oChain) Then
                oChain = Value
                SetData(oChain)
            End If
        End Set
    End Property

	' Function: Called when the chain changes. Refreshes the display.
	' Permission: Public
	' Return: N/A
	' Parameters: ByVal iSender AS Object
	Public Sub OnChainChanged(ByVal iSender As Object) Handles oChain.ChainChanged
		' Refreshes from the sender rather than from oChain.
		SetData(CType(iSender, UDChain))
	End Sub

#End Region

#Region " Methods "
	' Function: Fills the list with the steps of the chain
	' Permission: Friend
	' Return: N/A
	' Parameters: ByVal ichain as UDChain
    Friend Sub SetData(ByVal iChain As UDChain)
        'first clear the list.
        Me.cmbAll.Clear()
        ' A Nothing chain only clears the list. The buttons, menu items and step splitter keep
        ' their last state.
        If (Not iChain Is Nothing) Then
            oChainNextPosition = iChain.NextPosition
            Dim lCount As Integer = -1
            Dim lsi As UDStepInformation
            Dim lbr As System.Drawing.Color
            Dim lStep As Object
            Me.mStepSplitter.Reset()
            For Each lStep In iChain
                lCount += 1
                ' Every item the chain yields must be a UDStepInformation, or this cast throws.
                lsi = CType(lStep, UDStepInformation)
                If (lCount = iChain.NextPosition - 1) Then
                    lbr = Drawing.Color.YellowGreen
                ElseIf (lCount < iChain.NextPosition) Then
                    lbr = Drawing.Color.Gainsboro
                Else
                    lbr = Drawing.Color.Beige
                End If
                Dim lTxt As String = BExTextServices.ReplaceSAPParameters(lsi.OperationText, lsi.Parameters)
                Me.cmbAll.Add(0, New com.sap.bi.et.wad.ui.Controls.BExComboItem(lsi.UserPosition.ToString, UndoDropdownPanel.MakeUserString(lsi, lTxt), lbr), lsi.UserPosition.ToString)
                ' mStepSplitter is created only in Load, so SetData must not run before the
                ' control is loaded.
                Me.mStepSplitter.Add(lsi.UserPosition, UndoDropdownPanel.MakeUserString(lsi, lTxt))
            Next
            Me.mStepSplitter.NextPosition = iChain.NextPosition

            ' While this flag is set, the selection handler does not call GotoPosition, so syncing
            ' the list to the chain does not move the chain again. It must be cleared afterwards
            ' or user picks are ignored.
            Me.mUpdating = True
            If (Me.oChainNextPosition > 0) Then
                ' Items are inserted at index 0, so step k sits at index Count-1-k and the newest
                ' step is on top. With 5 steps and NextPosition 3 this selects index 2, the step
                ' at position 2, which is the last one applied.
                Me.cmbAll.SelectedIndex = (Me.cmbAll.Count() - Me.oChainNextPosition)
            End If
            Me.mUpdating = False
            Me.btnRedo.Enabled = (Me.oChain.NextPosition < Me.oChain.Count)
            ' Undo needs NextPosition above 1, so position 1 is never undone from here. Redo stays
            ' available while NextPosition is below Count, e.g. 3 of 5.
            Me.btnUndo.Enabled = (Me.oChain.NextPosition > 1)
            If (Not Me.opmnuREDO Is Nothing) Then
                Me.opmnuREDO.Enabled = Me.btnRedo.Enabled
            End If
            If (Not Me.opmnuUNDO Is Nothing) Then
                Me.opmnuUNDO.Enabled = Me.btnUndo.Enabled
            End If
            Me.mStepSplitter.SetRedo(Me.opmnuREDO, AddressOf Me.StepClicked)
            Me.mStepSplitter.SetUndo(Me.opmnuUNDO, AddressOf Me.StepClicked)
        End If
    End Sub
    ' Function: Menu holding the redo option
    ' Permission: Public
    ' Parameters: None
    Protected omnuREDO As com.sap.bi.et.wad.ui.Forms.MenuItem
    Public Property mnuRedo() As com.sap.bi.et.wad.ui.Forms.MenuItem
        Get
            Return omnuREDO
        End Get
        Set(ByVal Value As com.sap.bi.et.wad.ui.Forms.MenuItem)
            omnuREDO = Value
        End Set
    End Property
    ' Function: Menu holding the undo option
    ' Permission: Public
    ' Parameters: None
    Protected omnuUNDO As com.sap.bi.et.wad.ui.Forms.MenuItem
    Public Property mnuUndo() As com.sap.bi.et.wad.ui.Forms.MenuItem
        Get
            Return omnuUNDO
        End Get
        Set(ByVal Value As com.sap.bi.et.wad.ui.Forms.MenuItem)
            omnuUNDO = Value
        End Set
    End Property


    Protected WithEvents opmnuREDO As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem
    ' Function: Pmnu holding the redo option
    ' Permission: Public
    ' Parameters: None
    Public Property pmnuRedo() As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem
        Get
            Return opmnuREDO
        End Get
        Set(ByVal Value As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem)
            opmnuREDO = Value
            If (Not opmnuREDO Is Nothing) Then
                opmnuREDO.ImageList = Common.BExSharedImageList.SmallImageList
                ' Same shared image index as btnRedo gets in Load, so the menu item and the button
                ' show one icon.
                opmnuREDO.ImageIndex = 149
            End If
        End Set
    End Property

    Protected WithEvents opmnuUNDO As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem
    ' Function: Pmnu holding the undo option
    ' Permission: Public
    ' Parameters: None
    Public Property pmnuUndo() As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem
        Get
            Return opmnuUNDO
        End Get
        Set(ByVal Value As Syncfusion.Windows.Forms.Tools.XPMenus.ParentBarItem)
            opmnuUNDO = Value
            If (Not opmnuUNDO Is Nothing) Then
                opmnuUNDO.ImageList = Common.BExSharedImageList.SmallImageList
                ' Same shared image index as btnUndo gets in Load, so the menu item and the button
                ' show one icon.
                opmnuUNDO.ImageIndex = 152
            End If
        End Set
    End Property

    Private Sub btnUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUndo.Click
        If (Not oChain Is Nothing) Then
            oChain.Undo(False)
        End If

    End Sub

    Private Sub btnRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRedo.Click
        If (Not oChain Is Nothing) Then
            oChain.Redo(False)
        End If
    End Sub
    ' Function: used to synchronize the current step with the All combo
    ' Permission: Private
    ' Parameters: N/A
    Private mUpdating As Boolean = False
    Private Sub cmbAll_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAll.SelectedIndexChanged
        If (Not mUpdating) Then
            ' This reverses the mapping used in SetData: index i jumps to position Count-1-i, so
            ' index 0 of 5 items goes to position 4.
            Me.oChain.GotoPosition(Me.cmbAll.Count() - Me.cmbAll.SelectedIndex - 1)
        End If
    End Sub
    ' Function: assigns the images and creates the step splitter
    ' Permission: Private
    ' Parameters: N/A
    Private Sub UndoDropdown_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' this line assigns the appropriate image 
        ' from the shared image list to each button
        btnRedo.Image = Common.BExSharedImageList.SmallImageList.Images(149)
        btnUndo.Image = Common.BExSharedImageList.SmallImageList.Images(152)
        Me.mStepSplitter = New UDStepSplitter
    End Sub

    Private mStepSplitter As UDStepSplitter
    Private Sub opmnuREDO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opmnuREDO.Click
        If (Not oChain Is Nothing) Then
            oChain.Redo(False)
        End If
    End Sub

    ' Function: goes to the step whose position SetRedo or SetUndo stored in the clicked entry's Tag
    Friend Sub StepClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        If (Not oChain Is Nothing) Then
            oChain.GotoPosition(CInt(CType(sender, Syncfusion.Windows.Forms.Tools.XPMenus.BarItem).Tag))
        End If
    End Sub

    Private Sub opmnuUNDO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opmnuUNDO.Click
        If (Not oChain Is Nothing) Then
            oChain.Undo(False)
        End If
    End Sub

#End Region
End Class
