''' <summary>
''' a minimal interface for subject observer mechanism
''' </summary>
Public Interface UDView

    ''' <summary>
    ''' Notify the view of some new data
    ''' </summary>
    ''' <param name="iInstanceID">InstanceID to identify the particular ViewInstance</param>
    Sub GetViewByInstanceID(ByVal iInstanceID As Integer)

    ''' <summary>
    ''' Reread de ISA and reinit the view
    ''' </summary>
    ''' <param name="iObj"></param>
    Sub ReinitView(ByVal iObj As IUDPrimaryObject)

End Interface
