''' <summary>
''' Implemented by objects whose changes are recorded as steps. Each registers with a UDController,
''' raises SerializeStep to hand over the changes of a step, and is told through
''' RaiseEventRestoreStep to put back the serialized state of a given step.
''' </summary>
Public Interface IUDPrimaryObject

    ' Associations
    Property ChainID() As Integer

#Region "Serialize&DeSerialize "
    ''' <summary>
    ''' Serializes the changes involved by thisStep
    ''' </summary>
    ''' <param name="sender">the instance which discpatches this Step</param>
    ''' <param name="cArgs">the actual Step information container</param>
    Event SerializeStep(ByVal sender As Object, ByVal cArgs As UDSerializeStepEventArgs)

    ''' <summary>
    ''' DeSerialize the changes for this step, replace the change of iArgs.StepNumber with the original serialized value.
    ''' </summary>
    ''' <param name="iArgs">contains the information needed for deserialize this step</param>
    Sub RaiseEventRestoreStep(ByVal iArgs As UDDeSerializeStepEventArgs)

#End Region

#Region "Process Methods"

    ''' <summary>
    ''' Packs the given ISa to a format suitable for transmission, transmits it, converts the transmission format para, opns a new view
    ''' </summary>
    ''' <param name="cStep">the alive original ISA</param>
    Sub StoreStep(ByVal cStep As UDSerializeStepEventArgs)

#End Region

#Region "Registration "
    ''' <summary>
    ''' Registers this View Composite at the Controller.RegisterPrimaryObject
    ''' </summary>
    ''' <param name="Controller">the UDController</param>
    Sub RegisterUDPrimaryObject(ByVal Controller As UDController)

#End Region

#Region "Activation "

    ''' <summary>
    ''' If this ViewComposite is(envisioned as) activated visually, IViewWrapper dispatches first an activated Event, IViewWrapper.raiseEventPrimaryActivated.
    ''' </summary>
    Sub RaisePrimaryActivated()

#End Region

End Interface
