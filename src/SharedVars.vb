Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

''' <summary>
''' State shared by the add-in's application class, its external events, updaters and windows.
''' </summary>
Public Module SharedVars

#Region "Revit session"
    ''' <summary>
    ''' Id of the add-in's dockable pane.
    ''' </summary>
    Public SharedGUID As String = "5f1b9a3e-2c44-4d8e-9b0e-6a7d21c3f410"
    Public docPaneID As DockablePaneId
    ''' <summary>
    ''' Name of this Revit session's folder under %TEMP%\masterKey.
    ''' </summary>
    Public RevitInstanceGUID As String = ""
    Public revitVer As String = ""
    Public journalFile As String = ""
    Public debugSW As System.IO.StreamWriter
    Public formapp As UIApplication
    Public formdoc As Document
    Public sharedUIApp As UIControlledApplication
    Public updaterId As UpdaterId
    Public mkServer As ExtKNServer
    Public SharedTimer As System.Timers.Timer
    ''' <summary>
    ''' True when the account holds a licence (set by SharedCode.checkLic).
    ''' </summary>
    Public Registered As Boolean = False
    ''' <summary>
    ''' Window handle of the main window inside the dockable pane.
    ''' </summary>
    Public windowHwnd As IntPtr = IntPtr.Zero
    Public syncedWithCentral As Boolean = False
    Public sharedRefresh As Boolean = False
    Public DocOpening As Boolean = False
    Public isDocOpening As Boolean = False
    Public docNeedsSaved As Boolean = False
    Public DocStateIni As Boolean = False
    ''' <summary>
    ''' Sent with every service call (SharedCode.createVerInfo).
    ''' </summary>
    Public UserStat_MasterKeyBrand As String = "MasterKey"
    Public UserStat_MasterKeyVersion As String = ""
    Public UserStat_CADDesc As String = ""
    Public UserStat_OS As String = ""
#End Region

#Region "External events"
    Public handler As ExtEvent
    Public ExEvent As ExternalEvent
    Public handlerPlaceKeynote As ExtEventPlaceKeynote
    Public ExEventPlaceKeynote As ExternalEvent
    ''' <summary>
    ''' True while a raised external event has work pending; cleared on Revit's next idle.
    ''' </summary>
    Public SharedBol As Boolean = False
    Public isRevitIdol As Boolean = True
    Public ManRefresh As Boolean = False
    Public timer_attempts As Integer = 0
    Public suppressKill As Boolean = False
    Public ProcessedUpdaterOnce As Boolean = False
#End Region

#Region "Keynotes of the linked specification"
    Public kn_NextGenDoc As New List(Of cl_kn_NextGenDoc)
    Public kn_CurrentDoc As New List(Of cl_kn_NextGenDoc)
    ''' <summary>
    ''' The account's specifications: (0) GUID, (1) project, (2) project GUID, (3) specification, (4) status.
    ''' </summary>
    Public NxtGenListofProjects As List(Of List(Of String))
    Public mk_ServerSideDataUpdated As String = ""
    Public mk_LocalSideDataUpdated As String = ""
    Public mk_UserGUID As String = ""
    Public wasReloadSucessfull As Boolean = True
    Public RevitMKElements As New List(Of cl_ExistingRevitElements)
    Public mkelementsThatNeedAttention As New List(Of cl_ExistingRevitElements)
    Public UnrelatedKNElements As New List(Of cl_ExistingRevitElements)
    ''' <summary>
    ''' Audit choices as "elementId|choice".
    ''' </summary>
    Public AuditlstToProcess As New List(Of String)
    Public NewReconcileClicked As Boolean = False
#End Region

#Region "Main window"
    Public sharedFrm As frm_mewMainUI
    Public WPFWidth As Integer
    Public WPFHeight As Integer
    Public frm_Ini As Boolean = False
    Public ViewActivatedProcessing As Boolean = False
    Public disabledFix As Boolean = False
    Public internetConnectionAvaiable As Boolean = True
    Public manRefreshBtnClick As Boolean = False
    Public Searching As Boolean = False
    Public SharedDroppedNode As DevComponents.AdvTree.Node
    Public SharedDroppedPNode As DevComponents.AdvTree.Node
    Public SharedDroppedKeyValue As String
    Public SharedDroppedGUIDValue As String
    Public SharedDroppedWS_GUIDValue As String
    Public foundDocNode As DevComponents.AdvTree.Node
    Public Pos As Point
    Public updateReportDT As New DataTable
    ''' <summary>
    ''' Flat list read in groups of five: GUID, number, text, kind, action.
    ''' </summary>
    Public clausestoBeUpdated As New List(Of String)
#End Region

#Region "Keynote file (first version)"
    Public docKNPathLoc As String = ""
    Public bakKNPath As String = ""
    Public docKNTime As String = ""
    Public KNFileOutOfDate As Boolean = False
    Public notificationDiaShowing As Boolean = False
    Public newKNSet As Boolean = False
    Public Masterspec As Boolean = False
    Public failedGUID As String = ""
    Public outOfDateResult As New Autodesk.Internal.InfoCenter.ResultItem
#End Region

End Module
