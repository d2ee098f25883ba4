''' <summary>
''' The test's own primary object, driven as a caller drives it: its text is recorded as a step
''' and put back from the step's context on restore.
''' </summary>
Friend Class TestDocument
    Implements IUDPrimaryObject

    Public Text As String
    ''' <summary>
    ''' Every restore argument received, in order. Tests compare it with what the controller raised.
    ''' </summary>
    Public ReadOnly Restored As New List(Of UDDeSerializeStepEventArgs)
    Private mController As UDController

    Public Property ChainID() As Integer Implements IUDPrimaryObject.ChainID

    Public Event SerializeStep(ByVal sender As Object, ByVal cArgs As UDSerializeStepEventArgs) Implements IUDPrimaryObject.SerializeStep

    Public Sub New(ByVal iController As UDController)
        ' Registering here gives the document its controller and chain before any Record call
        ' needs them.
        RegisterUDPrimaryObject(iController)
    End Sub

    Public Sub Record(ByVal iText As String)
        Text = iText
        ' The text becomes the one parameter of "Set &1", so the views list this step as "Set one"
        ' and so on.
        Dim lStep As UDSerializeStepEventArgs = UDController.MakeNewSnapshot(Me, 1, "Set &1", New Object() {iText})
        ' The context is keyed by the document itself, and RaiseEventRestoreStep reads it back
        ' with GetMyContext(Me).
        lStep.AddContext(Me, iText)
        StoreStep(lStep)
    End Sub

    Public Sub RaiseEventRestoreStep(ByVal iArgs As UDDeSerializeStepEventArgs) Implements IUDPrimaryObject.RaiseEventRestoreStep
        Restored.Add(iArgs)
        Text = CStr(iArgs.GetMyContext(Me))
    End Sub

    Public Sub StoreStep(ByVal cStep As UDSerializeStepEventArgs) Implements IUDPrimaryObject.StoreStep
        ' Saves straight to the controller without raising SerializeStep.
        mController.SaveStep(cStep)
    End Sub

    Public Sub RegisterUDPrimaryObject(ByVal Controller As UDController) Implements IUDPrimaryObject.RegisterUDPrimaryObject
        mController = Controller
        UDController.RegisterPrimary(Me)
    End Sub

    Public Sub RaisePrimaryActivated() Implements IUDPrimaryObject.RaisePrimaryActivated
        ' Makes the controller switch the views to this document's chain.
        mController.ChainActivated(Me)
    End Sub
End Class
