''' <summary>
''' interface definining the compaction and decompaction methods of Steps.
''' The idea is:
''' -InitialData saved first time to an empty access state
''' -The diff between the initial snapshot and the next step is saved as additional snapshot
''' -every later step compared to the step before
''' -Compact: an item stores 2 steps and the difference between the step before and after
''' -DeCompact must restore the step before, and the step after
''' </summary>
Public Interface IUDCompactation

    ' Associations and constants
    ReadOnly Property IsCompacted() As Boolean

#Region " Process Methods"

    ''' <summary>
    ''' Compact a Step. When called from the last iteration of compaction the iPrevStep should contain the InitialData
    ''' </summary>
    ''' <param name="iPrevStep">the object associated with the ISA before the compacted step (being interpreted object-dependently)</param>
    ''' <returns>True, if the acsompaniing ISA-String should be deleted. False otherwise</returns>
    Function Compact(ByVal iPrevStep As Object) As Boolean

    ''' <summary>
    ''' DeCompact(restore) a Step
    ''' </summary>
    ''' <param name="iPrevStep">the step to restore</param>
    Sub DeCompact(ByVal iPrevStep As Object)

#End Region

End Interface
