' Client proxy for the ISpecDocExport service declared in the MKWebSvr namespace, built on WCF's
' ClientBase. Each method forwards its arguments, unchanged and in order, to the channel that
' ClientBase opens from the chosen endpoint. It returns the XElement reply untouched, leaving
' interpretation to callers. Every operation has a blocking form and a Task-returning Async form
' with identical parameters.
Option Strict On
Option Explicit On


Namespace MKWebSvr
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these forwarding members instead of into
    ''' them.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class SpecDocExportClient
        Inherits System.ServiceModel.ClientBase(Of MasterKeyver2_2022.MKWebSvr.ISpecDocExport)
        Implements MasterKeyver2_2022.MKWebSvr.ISpecDocExport
        
        ''' <summary>
        ''' Relies on the endpoint configured for this contract in the application's configuration.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Selects a named endpoint entry from configuration, and that entry provides both the
        ''' binding and the address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' This overload and the next keep the named endpoint's binding but swap in the address
        ''' given.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Binding and address are supplied in code, so no configuration entry is required.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Sends the credentials and SpecGUID followed by four usage fields: brand, version, CAD
        ''' description and OS. Because all parameters are Strings, a swapped argument still
        ''' compiles, and callers must preserve this order.
        ''' </summary>
        Public Function GetSpecDocList(ByVal Username As String, ByVal Password As String, ByVal SpecGUID As String, ByVal UserStat_MasterKeyBrand As String, ByVal UserStat_MasterKeyVersion As String, ByVal UserStat_CADDesc As String, ByVal UserStat_OS As String) As System.Xml.Linq.XElement Implements MasterKeyver2_2022.MKWebSvr.ISpecDocExport.GetSpecDocList
            ' Blocks until the reply arrives. Communication faults and timeouts are not handled
            ' here and propagate to the caller.
            Return MyBase.Channel.GetSpecDocList(Username, Password, SpecGUID, UserStat_MasterKeyBrand, UserStat_MasterKeyVersion, UserStat_CADDesc, UserStat_OS)
        End Function
        
        ''' <summary>
        ''' The returned Task completes with the reply, and faults appear when it is awaited.
        ''' </summary>
        Public Function GetSpecDocListAsync(ByVal Username As String, ByVal Password As String, ByVal SpecGUID As String, ByVal UserStat_MasterKeyBrand As String, ByVal UserStat_MasterKeyVersion As String, ByVal UserStat_CADDesc As String, ByVal UserStat_OS As String) As System.Threading.Tasks.Task(Of System.Xml.Linq.XElement) Implements MasterKeyver2_2022.MKWebSvr.ISpecDocExport.GetSpecDocListAsync
            Return MyBase.Channel.GetSpecDocListAsync(Username, Password, SpecGUID, UserStat_MasterKeyBrand, UserStat_MasterKeyVersion, UserStat_CADDesc, UserStat_OS)
        End Function
        
        ''' <summary>
        ''' VersionID is taken before SpecGUID, and no usage fields are sent.
        ''' </summary>
        Public Function GetSpecDoc(ByVal Username As String, ByVal Password As String, ByVal VersionID As String, ByVal SpecGUID As String) As System.Xml.Linq.XElement Implements MasterKeyver2_2022.MKWebSvr.ISpecDocExport.GetSpecDoc
            Return MyBase.Channel.GetSpecDoc(Username, Password, VersionID, SpecGUID)
        End Function
        
        Public Function GetSpecDocAsync(ByVal Username As String, ByVal Password As String, ByVal VersionID As String, ByVal SpecGUID As String) As System.Threading.Tasks.Task(Of System.Xml.Linq.XElement) Implements MasterKeyver2_2022.MKWebSvr.ISpecDocExport.GetSpecDocAsync
            Return MyBase.Channel.GetSpecDocAsync(Username, Password, VersionID, SpecGUID)
        End Function
        
        ''' <summary>
        ''' Same parameters as GetSpecDocList without the CAD description and OS fields.
        ''' </summary>
        Public Function GetSpecDoc2(ByVal Username As String, ByVal Password As String, ByVal SpecGUID As String, ByVal UserStat_MasterKeyBrand As String, ByVal UserStat_MasterKeyVersion As String) As System.Xml.Linq.XElement Implements MasterKeyver2_2022.MKWebSvr.ISpecDocExport.GetSpecDoc2
            Return MyBase.Channel.GetSpecDoc2(Username, Password, SpecGUID, UserStat_MasterKeyBrand, UserStat_MasterKeyVersion)
        End Function
        
        Public Function GetSpecDoc2Async(ByVal Username As String, ByVal Password As String, ByVal SpecGUID As String, ByVal UserStat_MasterKeyBrand As String, ByVal UserStat_MasterKeyVersion As String) As System.Threading.Tasks.Task(Of System.Xml.Linq.XElement) Implements MasterKeyver2_2022.MKWebSvr.ISpecDocExport.GetSpecDoc2Async
            Return MyBase.Channel.GetSpecDoc2Async(Username, Password, SpecGUID, UserStat_MasterKeyBrand, UserStat_MasterKeyVersion)
        End Function
        
        ''' <summary>
        ''' Forwards fifteen positional arguments: credentials, an Integer ResponseTypeRequired, the
        ''' Boolean flags IsClauseKeynote, IsDeleted and IsActive, and String values from SpecGUID
        ''' through PeopleGUID_UpdatedBy. With three Booleans and many Strings next to each other, a
        ''' misplaced argument is easy to overlook.
        ''' </summary>
        Public Function SynchKeynoteUp(ByVal Username As String, ByVal Password As String, ByVal ResponseTypeRequired As Integer, ByVal IsClauseKeynote As Boolean, ByVal UserStat_MasterKeyBrand As String, ByVal UserStat_MasterKeyVersion As String, ByVal SpecGUID As String, ByVal WorkSectionGUID As String, ByVal ClauseGUID As String, ByVal KeynoteGUID As String, ByVal KeynoteID_Custom As String, ByVal KeynoteText As String, ByVal PeopleGUID_UpdatedBy As String, ByVal IsDeleted As Boolean, ByVal IsActive As Boolean) As System.Xml.Linq.XElement Implements MasterKeyver2_2022.MKWebSvr.ISpecDocExport.SynchKeynoteUp
            Return MyBase.Channel.SynchKeynoteUp(Username, Password, ResponseTypeRequired, IsClauseKeynote, UserStat_MasterKeyBrand, UserStat_MasterKeyVersion, SpecGUID, WorkSectionGUID, ClauseGUID, KeynoteGUID, KeynoteID_Custom, KeynoteText, PeopleGUID_UpdatedBy, IsDeleted, IsActive)
        End Function
        
        ''' <summary>
        ''' Identical fifteen arguments in the same order, and the Task yields the reply.
        ''' </summary>
        Public Function SynchKeynoteUpAsync(ByVal Username As String, ByVal Password As String, ByVal ResponseTypeRequired As Integer, ByVal IsClauseKeynote As Boolean, ByVal UserStat_MasterKeyBrand As String, ByVal UserStat_MasterKeyVersion As String, ByVal SpecGUID As String, ByVal WorkSectionGUID As String, ByVal ClauseGUID As String, ByVal KeynoteGUID As String, ByVal KeynoteID_Custom As String, ByVal KeynoteText As String, ByVal PeopleGUID_UpdatedBy As String, ByVal IsDeleted As Boolean, ByVal IsActive As Boolean) As System.Threading.Tasks.Task(Of System.Xml.Linq.XElement) Implements MasterKeyver2_2022.MKWebSvr.ISpecDocExport.SynchKeynoteUpAsync
            Return MyBase.Channel.SynchKeynoteUpAsync(Username, Password, ResponseTypeRequired, IsClauseKeynote, UserStat_MasterKeyBrand, UserStat_MasterKeyVersion, SpecGUID, WorkSectionGUID, ClauseGUID, KeynoteGUID, KeynoteID_Custom, KeynoteText, PeopleGUID_UpdatedBy, IsDeleted, IsActive)
        End Function
    End Class
End Namespace
