' Keeps undo/redo history: each primary object gets a chain ID, its saved snapshots go into a
' per-chain list, and a controller-wide list records every save along with the position of all
' chains at that moment. A caller builds args with MakeNewSnapshot, attaches per-view state
' through AddContext, and passes the args to SaveStep, which creates the chain on first use,
' appends the snapshot and may raise ChainSwitched. Undo, Redo and GotoPosition on a chain move
' its NextPosition and replay the stored snapshot, first to the primary object and then to the
' controller's DeSerializeStep handlers, which read their state back through GetMyContext.
Imports com.sap.bi.et.common.appl

Friend Class UDViewContexts
    Inherits CollectionBase

    Public Sub Add(ByVal iObj As UDViewContext)
        InnerList.Add(iObj)
    End Sub

    ''' <summary>
    ''' Linear scan that returns the Data of the first context whose type is the very same Type
    ''' object and whose ID string matches; later duplicates are never reached, and no match returns
    ''' Nothing.
    ''' </summary>
    Friend Function GetItemData(ByVal iType As Type, ByVal iInstanceID As String) As Object
        Dim lContext As UDViewContext
        For Each lContext In InnerList
            If lContext.TheType Is iType And lContext.InstanceObjectID = iInstanceID Then
                Return lContext.Data
            End If
        Next
        Return Nothing
    End Function
End Class

Friend Class UDViewContext
    Public TheType As Type
    Public InstanceObjectID As String
    Public Data As Object

    Public Sub New(ByVal iType As Type, ByVal iInstanceID As String, ByVal iData As Object)
        TheType = iType
        InstanceObjectID = iInstanceID
        Data = iData
    End Sub
End Class

''' <summary>
''' Maps each chain ID to that chain's NextPosition; filled by
''' UDCollectionChain.GetPositionRecordList.
''' </summary>
Friend Class UDStepListPositionRecord
    Inherits Hashtable
End Class

#Region "UDSnapShot"
Public Class UDStepInformation
    Public ObjectName As String
    Public OperationTypeID As Int32
    Public OperationText As String
    Public Parameters() As String
    Friend UserPosition As Integer

    Friend Sub New(ByVal iOperationTypeID As Int32, ByVal iOperationText As String, Optional ByVal iParameters() As Object = Nothing)
        OperationTypeID = iOperationTypeID
        OperationText = iOperationText
        If iParameters Is Nothing Then
            ' An upper bound of -1 gives a zero-length array, so Parameters is empty rather than
            ' Nothing when no parameters are passed.
            ReDim Parameters(-1)
        Else
            ReDim Parameters(iParameters.Length - 1)
        End If

        Dim pos As Int32
        If Not iParameters Is Nothing Then
            Dim o As Object
            ' Each parameter is kept only as its ToString text, so every element must be
            ' non-Nothing.
            For Each o In iParameters
                Parameters.SetValue(o.ToString, pos)
                pos += 1
            Next
        End If
    End Sub
End Class

''' <summary>
''' A step for one primary object, plus the per-view state saved with it so the views can restore
''' themselves when the step is replayed.
''' </summary>
Friend Class UDSnapShot
    Inherits UDStepInformation
    Friend Compacted As Boolean
    Friend PrimaryObject As IUDPrimaryObject
    Private ViewContexts As UDViewContexts

    Friend Sub New(ByVal iPrimObj As IUDPrimaryObject, ByVal iOperationTypeID As Int32, ByVal iOperationCaption As String, Optional ByVal iParameters() As Object = Nothing)
        MyBase.New(iOperationTypeID, iOperationCaption, iParameters)
        PrimaryObject = iPrimObj
        ViewContexts = New UDViewContexts
    End Sub

    Friend Sub AddContext(ByVal iContext As UDViewContext)
        ViewContexts.Add(iContext)
    End Sub

    Friend Function GetMyContext(ByVal iType As Type, ByVal iObjInstanceID As String) As Object
        Return ViewContexts.GetItemData(iType, iObjInstanceID)
    End Function

End Class
#End Region

''' <summary>
''' One entry of the controller-wide history: the saved step and, for every chain, its NextPosition
''' right after that save.
''' </summary>
Public Class UDGlobalStep
    Public Information As UDStepInformation
    Friend StepListPositions As UDStepListPositionRecord

    Friend Sub New(ByVal iSnapShot As UDStepInformation, ByVal iStepListPositions As UDStepListPositionRecord)
        Information = iSnapShot
        StepListPositions = iStepListPositions
    End Sub
End Class

Public Class UDArrayListGlobalStep
    Inherits ArrayList
End Class

Public Class UDCollectionChain
    Inherits Hashtable
    ''' <summary>
    ''' Example: chain 1 holding two steps with none undone and chain 2 holding one step gives {1:
    ''' 2, 2: 1}.
    ''' </summary>
    Friend Function GetPositionRecordList() As UDStepListPositionRecord
        Dim be As DictionaryEntry
        Dim ht As New UDStepListPositionRecord
        For Each be In Me
            ht.Add(CType(be.Value, UDChain).ChainID, CType(be.Value, UDChain).NextPosition)
        Next
        Return ht
    End Function
End Class

#Region "EventArgs"
Public Class UDDeSerializeStepEventArgs
    Friend Snapshot As UDSnapShot
    Public PrimaryObject As IUDPrimaryObject
    Friend Sub New(ByVal iSnapshot As UDSnapShot, ByVal iPrimaryObject As IUDPrimaryObject)
        Snapshot = iSnapshot
        PrimaryObject = iPrimaryObject
    End Sub
    ''' <summary>
    ''' The key is the instance's type plus its GetHashCode text, so this finds the context only for
    ''' the same instance, or one with identical type and hash code, that was given to AddContext
    ''' when the step was saved.
    ''' </summary>
    Public Function GetMyContext(ByVal iInstance As Object) As Object
        Return Snapshot.GetMyContext(iInstance.GetType, iInstance.GetHashCode.ToString)
    End Function
End Class

Public Class UDSerializeStepEventArgs
    Friend Snapshot As UDSnapShot
    Friend PrimaryObject As IUDPrimaryObject
    Friend Sub New(ByVal iPrimaryObject As IUDPrimaryObject, ByVal iSnapshot As UDSnapShot)
        PrimaryObject = iPrimaryObject
        Snapshot = iSnapshot
    End Sub
    Public Sub AddContext(ByVal iInstance As Object, ByVal iContext As Object)
        ' The key is built exactly as GetMyContext builds it; adding again for the same instance
        ' stores another entry that GetMyContext never returns, because the first match wins.
        Snapshot.AddContext(New UDViewContext(iInstance.GetType, iInstance.GetHashCode.ToString, iContext))
    End Sub
End Class
#End Region

Public Class UDController
    Private mChainCollection As New UDCollectionChain
    Friend GlobalStepList As New UDArrayListGlobalStep
    Friend Shared Function MakeNewSnapshot2(ByVal iPrimObject As IUDPrimaryObject, ByVal iOperationID As Int32, ByVal iOperationText As String, _
       Optional ByVal iParameters() As Object = Nothing) As UDSnapShot
        Return New UDSnapShot(iPrimObject, iOperationID, iOperationText, iParameters)
    End Function
    ''' <summary>
    ''' Starting point for recording a step: fill the returned args through AddContext, then pass
    ''' them to SaveStep.
    ''' </summary>
    Public Shared Function MakeNewSnapshot(ByVal iPrimObject As IUDPrimaryObject, ByVal iOperationID As Int32, ByVal iOperationText As String, _
       Optional ByVal iParameters() As Object = Nothing) As UDSerializeStepEventArgs
        Return New UDSerializeStepEventArgs(iPrimObject, New UDSnapShot(iPrimObject, iOperationID, iOperationText, iParameters))
    End Function

    ''' <summary>
    ''' Shared by all controllers and starting at 1, so no issued ID equals the initial
    ''' fCurrentChainID of 0.
    ''' </summary>
    Private Shared msLastIssuedChainID As Integer = 1
    Public Shared Sub RegisterPrimary(ByVal iObj As IUDPrimaryObject)
        iObj.ChainID = msLastIssuedChainID
        msLastIssuedChainID += 1
    End Sub

    Friend Event ChainSwitched(ByVal Sender As Object, ByVal nxtChain As UDChain)

    Public Sub ChainActivated(ByVal iPrimaryObject As IUDPrimaryObject)
        Try
            ' Hashtable returns Nothing for an unknown key, so for a primary object with no saved
            ' steps the handlers receive Nothing as the chain; unlike SaveStep, this leaves
            ' fCurrentChainID unchanged.
            Dim lChain As UDChain = mChainCollection.Item(iPrimaryObject.ChainID)
            RaiseEvent ChainSwitched(Me, lChain)
        Catch ex As System.IndexOutOfRangeException
        End Try

    End Sub

    Public Sub SaveStep(ByVal iSerEventArgs As UDSerializeStepEventArgs)
        Dim lChain As UDChain
        Try
            ' An unknown chain ID yields Nothing here, which the check below turns into a new
            ' chain registered under that ID.
            lChain = mChainCollection.Item(iSerEventArgs.PrimaryObject.ChainID)
        Catch ex As IndexOutOfRangeException
            lChain = New UDChain(Me, iSerEventArgs.PrimaryObject.ChainID)
            mChainCollection.Add(iSerEventArgs.PrimaryObject.ChainID, lChain)
        End Try
        If lChain Is Nothing Then
            lChain = New UDChain(Me, iSerEventArgs.PrimaryObject.ChainID)
            mChainCollection.Add(iSerEventArgs.PrimaryObject.ChainID, lChain)
        End If

        ' Adding first discards any undone steps of this chain and makes the position record taken
        ' next already include the new step.
        lChain.Add(iSerEventArgs.Snapshot)
        GlobalStepList.Add(New UDGlobalStep(iSerEventArgs.Snapshot, mChainCollection.GetPositionRecordList))

        ' Because fCurrentChainID starts at 0, the first save always raises ChainSwitched; after
        ' that, only a save on a different chain does.
        If fCurrentChainID <> lChain.ChainID Then
            fCurrentChainID = lChain.ChainID
            RaiseEvent ChainSwitched(Me, lChain)
        End If
    End Sub
    Friend fCurrentChainID As Int32

    Public Event DeSerializeStep(ByVal Sender As Object, ByVal Args As UDDeSerializeStepEventArgs)
    ''' <summary>
    ''' Called by UDChain.GotoPosition after the primary object itself has been told to restore.
    ''' </summary>
    Friend Sub RaiseEventDeSerializeStep(ByVal iArgs As UDDeSerializeStepEventArgs)
        RaiseEvent DeSerializeStep(Me, iArgs)
    End Sub
End Class

Friend Class UDChain
    Inherits ArrayList
    Private mController As UDController
    ''' <summary> ChainID. Defined by the primary enmarated type. </summary>
    Friend ChainID As Int32
    ''' <summary>
    ''' Steps below this index are the applied ones; those from it up to Count can be redone.
    ''' </summary>
    Friend NextPosition As Int32

    Public Event ChainChanged(ByVal Sender As Object)

    Friend Sub New(ByVal iController As UDController, ByVal iChainID As Int32)
        mController = iController
        ChainID = iChainID
        NextPosition = 0 'Points to the position where the next Step will be stored.
    End Sub
    Public Function Redo(Optional ByVal iGlobal As Boolean = False) As UDSnapShot
        ' Requires a redoable step at NextPosition; with iGlobal True the snapshot is returned
        ' without being restored and NextPosition stays where it was.
        Log.Trace.Assert(NextPosition < Count, "Attempt Redo w.o. Object on ChainID=" & ChainID.ToString & _
           " NextPosition" & NextPosition.ToString & " Count=" & Count.ToString)
        ' After an undo, NextPosition is the index of the step just undone, so redo restores
        ' that index, moves NextPosition one further and returns that snapshot.
        Dim lSnapShot As UDSnapShot = Item(NextPosition)
        GotoPositionGlobal(NextPosition, iGlobal)
        Return lSnapShot
    End Function
    Public Sub Undo(Optional ByVal iGlobal As Boolean = False)
        ' The current step sits at NextPosition - 1 and undo restores the one before it, so the
        ' first step of a chain is never undone. Example: NextPosition 3 restores index 1 and
        ' leaves NextPosition at 2.
        Log.Trace.Assert(NextPosition > 1, "Attempt Redo w.o. Object on ChainID=" & ChainID.ToString & _
           " NextPosition" & NextPosition.ToString & " Count=" & Count.ToString)
        GotoPositionGlobal(NextPosition - 2, iGlobal)
    End Sub
    ''' <summary> Usually NextPosition points to the position where the Next Snapshot will be stored !
    ''' However this method is called directly after a restoration to an Older Snapshot.
    '''   NextPosition contains iPos + 1 </summary>
    Public Sub GotoPositionGlobal(ByVal iPos As Integer, Optional ByVal iGlobal As Boolean = False)
        ' With iGlobal True nothing happens here: no restore, no position change and no event.
        If Not iGlobal Then
            GotoPosition(iPos)
            RaiseEvent ChainChanged(Me)
        End If
    End Sub
    Public Sub GotoPosition(ByVal iPos As Integer)
        ' An out-of-range iPos throws from Item before any state changes; NextPosition is set
        ' before notifying, so handlers already see the restored position.
        Dim lSnapShot As UDSnapShot = Item(iPos)

        'Control where next SnapShot will be stored.
        NextPosition = iPos + 1

        Dim lPrimObj As IUDPrimaryObject = lSnapShot.PrimaryObject
        Dim lArgs As New UDDeSerializeStepEventArgs(lSnapShot, lPrimObj)
        ' Both listeners get the same args, so either can call GetMyContext for the state saved
        ' with this snapshot.
        lPrimObj.RaiseEventRestoreStep(lArgs)
        mController.RaiseEventDeSerializeStep(lArgs)
        RaiseEvent ChainChanged(Me)
    End Sub
    Friend Shadows Sub Add(ByVal iSnapShot As UDSnapShot)
        ' Saving after an undo drops the redo tail. Example: Count 5 and NextPosition 3 removes
        ' indices 3 and 4, stores the new step at index 3 and sets NextPosition to 4.
        If NextPosition < Count Then
            RemoveRange(NextPosition, Count - NextPosition)
        End If
        ' UserPosition records the step's index within its chain.
        iSnapShot.UserPosition = NextPosition
        MyBase.Add(iSnapShot)
        NextPosition = Count
        RaiseEvent ChainChanged(Me)
    End Sub
End Class
