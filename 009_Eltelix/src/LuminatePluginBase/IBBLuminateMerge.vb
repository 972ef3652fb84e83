Imports Eltelix.PIA.RE7.BBInterfaces

Namespace LuminatePluginBase
    ''' <summary>The session that a plug-in object works in.</summary>
    Public Interface IBBLuminateMainBase
        Property Context As IBBSessionContext
        Property RegRoot As String
    End Interface

    ''' <summary>One merge of two host records, as the plug-in carries it out.</summary>
    Public Interface IBBLuminateMergeMain
        Inherits IBBLuminateMainBase
        Property FromConstituentID As Integer
        Property ToConstituentID As Integer
        Property OriginalUsername As String
        Property OriginalLuminateEmailAddress As String
        Property OriginalREEmailAddress As String
        Property OriginalEmailStatus As String
        Sub Closedown()
        Function PrepareForMerge() As Boolean
        Sub MergeConstituentsInLuminateOnline()
        Sub UpdateLuminateFieldsInRE(ByVal Optional mergedInLuminate As Boolean = True)
        Sub UpdateLuminateFieldsInRE(ByVal fromLuminateID As String, ByVal fromREVersion As Integer, ByVal fromLOVersion As Integer, ByVal toLuminateID As String, ByVal Optional mergedInLuminate As Boolean = True)
        Sub CleanupLinkdata(ByVal destinationID As String, ByVal sourceID As String)
    End Interface

    ''' <summary>The merge as the host's merge events drive it: which side is linked online.</summary>
    Public Interface IBBLuminateMerge
        Inherits IBBLuminateMergeMain
        Property FromConstituentIsLinked As Boolean
        ReadOnly Property ToConstituentIsLinked As Boolean
        Sub DirtyConstituent(member_id As Integer)
        Function CriteriaRequiresMergeInLO(ByVal criteria As Object, ByVal deleteConstit As Boolean) As Boolean
    End Interface
End Namespace
