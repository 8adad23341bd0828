''' <summary>
''' One keynote of the linked specification: a work section, a clause, a clause keynote, the
''' project root or a project keynote, as the main window's tree and the keynote table use it.
''' </summary>
Public Class cl_kn_NextGenDoc
    Public Property KeynoteNo As String = ""
    Public Property KeynoteText As String = ""
    ''' <summary>
    ''' KeynoteNo of the parent keynote, or "Root" at the top level.
    ''' </summary>
    Public Property KeynoteParant As String = ""
    Public Property KeynoteGUID As String = ""
    ''' <summary>
    ''' "WS", "Clause", "CBICustom", "UserRoot", "UserCustom", "Orphaned" or "Removed".
    ''' </summary>
    Public Property KeynoteType As String = ""
    ''' <summary>
    ''' "DuplicateWS" for a work section that appears twice in the specification.
    ''' </summary>
    Public Property KeynoteStatus As String = ""
    Public Property KeynoteDeleted As Boolean = False
    ''' <summary>
    ''' GUID of the person who changed the keynote last.
    ''' </summary>
    Public Property PersonModifiedGUID As String = ""
    Public Property dateModified As String = ""
    Public Property KeynoteClauseGUID As String = ""
    Public Property ID As String = ""
    Public Property superToolTipProv As NodeSuperTooltipProvider
End Class
