''' <summary>
''' A document of the example: a text box whose text is recorded as a step when the person asks,
''' and put back when a view restores one of its steps.
''' </summary>
Public Class TextDocument
    Implements IUDPrimaryObject

    Public ReadOnly Box As TextBox
    Private mController As UDController

    Public Property ChainID() As Integer Implements IUDPrimaryObject.ChainID

    Public Event SerializeStep(ByVal sender As Object, ByVal cArgs As UDSerializeStepEventArgs) Implements IUDPrimaryObject.SerializeStep

    Public Sub New(ByVal iBox As TextBox, ByVal iController As UDController)
        Box = iBox
        RegisterUDPrimaryObject(iController)
        AddHandler Box.Enter, Sub(sender, e) RaisePrimaryActivated()
    End Sub

    Public Sub RecordStep()
        Dim lStep As UDSerializeStepEventArgs = UDController.MakeNewSnapshot(Me, 1, "Text: &1", New Object() {Box.Text})
        lStep.AddContext(Box, Box.Text)
        StoreStep(lStep)
    End Sub

    Public Sub RaiseEventRestoreStep(ByVal iArgs As UDDeSerializeStepEventArgs) Implements IUDPrimaryObject.RaiseEventRestoreStep
        Box.Text = CStr(iArgs.GetMyContext(Box))
    End Sub

    Public Sub StoreStep(ByVal cStep As UDSerializeStepEventArgs) Implements IUDPrimaryObject.StoreStep
        RaiseEvent SerializeStep(Me, cStep)
        mController.SaveStep(cStep)
    End Sub

    Public Sub RegisterUDPrimaryObject(ByVal Controller As UDController) Implements IUDPrimaryObject.RegisterUDPrimaryObject
        mController = Controller
        UDController.RegisterPrimary(Me)
    End Sub

    Public Sub RaisePrimaryActivated() Implements IUDPrimaryObject.RaisePrimaryActivated
        mController.ChainActivated(Me)
    End Sub
End Class
