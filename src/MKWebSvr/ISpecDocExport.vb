' Declares the WCF service contract for a remote specification-document service, which a client
' proxy implements and calls. It has three read operations that return XML and one upload
' operation that sends a keynote change. Each operation is declared twice, once blocking and once
' returning a Task, and both share one Action and ReplyAction, so WCF treats them as the same
' message exchange and the caller can pick either form. Every call carries the username and
' password as ordinary parameters, and the interface itself holds no state.
Option Strict On
Option Explicit On


Namespace MKWebSvr
    
    ''' <summary>
    ''' The Namespace value sets the XML namespace of every message. The concatenated
    ''' ConfigurationName comes out as the namespace-qualified interface name, and it must match the
    ''' contract name in the client endpoint configuration or the proxy cannot find its endpoint.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(Namespace:="http://specservice.example/svc", ConfigurationName:="MKWebSvr.ISpecDocExpo"& _ 
        "rt")>  _
    Public Interface ISpecDocExport
        
        ''' <summary>
        ''' The result is the raw response XML element, which callers read themselves. By default
        ''' WCF uses parameter names as message element names, so renaming or reordering these
        ''' parameters changes the wire format the service expects.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://specservice.example/svc/ISpecDocExport/GetSpecDocList", ReplyAction:="http://specservice.example/svc/ISpecDocExport/GetSpecDocListRespon"& _ 
            "se")>  _
        Function GetSpecDocList(ByVal Username As String, ByVal Password As String, ByVal SpecGUID As String, ByVal UserStat_MasterKeyBrand As String, ByVal UserStat_MasterKeyVersion As String, ByVal UserStat_CADDesc As String, ByVal UserStat_OS As String) As System.Xml.Linq.XElement
        
        ''' <summary>
        ''' This has the same Action as GetSpecDocList, so WCF maps it to that operation rather than
        ''' to a second one. Awaiting the Task yields the same XElement.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://specservice.example/svc/ISpecDocExport/GetSpecDocList", ReplyAction:="http://specservice.example/svc/ISpecDocExport/GetSpecDocListRespon"& _ 
            "se")>  _
        Function GetSpecDocListAsync(ByVal Username As String, ByVal Password As String, ByVal SpecGUID As String, ByVal UserStat_MasterKeyBrand As String, ByVal UserStat_MasterKeyVersion As String, ByVal UserStat_CADDesc As String, ByVal UserStat_OS As String) As System.Threading.Tasks.Task(Of System.Xml.Linq.XElement)
        
        ''' <summary>
        ''' Unlike the list call, this one takes VersionID as well as SpecGUID and sends none of the
        ''' UserStat_ values.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://specservice.example/svc/ISpecDocExport/GetSpecDoc", ReplyAction:="http://specservice.example/svc/ISpecDocExport/GetSpecDocRespons"& _ 
            "e")>  _
        Function GetSpecDoc(ByVal Username As String, ByVal Password As String, ByVal VersionID As String, ByVal SpecGUID As String) As System.Xml.Linq.XElement
        
        ''' <summary>
        ''' This is the Task-returning twin of GetSpecDoc and is tied to it by the shared Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://specservice.example/svc/ISpecDocExport/GetSpecDoc", ReplyAction:="http://specservice.example/svc/ISpecDocExport/GetSpecDocRespons"& _ 
            "e")>  _
        Function GetSpecDocAsync(ByVal Username As String, ByVal Password As String, ByVal VersionID As String, ByVal SpecGUID As String) As System.Threading.Tasks.Task(Of System.Xml.Linq.XElement)
        
        ''' <summary>
        ''' This sends only the first two UserStat_ values, while GetSpecDocList sends four.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://specservice.example/svc/ISpecDocExport/GetSpecDoc2", ReplyAction:="http://specservice.example/svc/ISpecDocExport/GetSpecDoc2Respon"& _ 
            "se")>  _
        Function GetSpecDoc2(ByVal Username As String, ByVal Password As String, ByVal SpecGUID As String, ByVal UserStat_MasterKeyBrand As String, ByVal UserStat_MasterKeyVersion As String) As System.Xml.Linq.XElement
        
        ''' <summary>
        ''' This is the Task-returning twin of GetSpecDoc2, sharing its Action and reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://specservice.example/svc/ISpecDocExport/GetSpecDoc2", ReplyAction:="http://specservice.example/svc/ISpecDocExport/GetSpecDoc2Respon"& _ 
            "se")>  _
        Function GetSpecDoc2Async(ByVal Username As String, ByVal Password As String, ByVal SpecGUID As String, ByVal UserStat_MasterKeyBrand As String, ByVal UserStat_MasterKeyVersion As String) As System.Threading.Tasks.Task(Of System.Xml.Linq.XElement)
        
        ''' <summary>
        ''' This sends one keynote's full state upward in a single call, with IsDeleted and IsActive
        ''' passed explicitly. ResponseTypeRequired is an Integer whose accepted values this
        ''' contract does not define.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://specservice.example/svc/ISpecDocExport/SynchKeynoteUp", ReplyAction:="http://specservice.example/svc/ISpecDocExport/SynchKeynoteUpRes"& _ 
            "ponse")>  _
        Function SynchKeynoteUp(ByVal Username As String, ByVal Password As String, ByVal ResponseTypeRequired As Integer, ByVal IsClauseKeynote As Boolean, ByVal UserStat_MasterKeyBrand As String, ByVal UserStat_MasterKeyVersion As String, ByVal SpecGUID As String, ByVal WorkSectionGUID As String, ByVal ClauseGUID As String, ByVal KeynoteGUID As String, ByVal KeynoteID_Custom As String, ByVal KeynoteText As String, ByVal PeopleGUID_UpdatedBy As String, ByVal IsDeleted As Boolean, ByVal IsActive As Boolean) As System.Xml.Linq.XElement
        
        ''' <summary>
        ''' This is the Task-returning twin of SynchKeynoteUp. Its fifteen parameters must stay in
        ''' the same names and order as the synchronous form.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://specservice.example/svc/ISpecDocExport/SynchKeynoteUp", ReplyAction:="http://specservice.example/svc/ISpecDocExport/SynchKeynoteUpRes"& _ 
            "ponse")>  _
        Function SynchKeynoteUpAsync(ByVal Username As String, ByVal Password As String, ByVal ResponseTypeRequired As Integer, ByVal IsClauseKeynote As Boolean, ByVal UserStat_MasterKeyBrand As String, ByVal UserStat_MasterKeyVersion As String, ByVal SpecGUID As String, ByVal WorkSectionGUID As String, ByVal ClauseGUID As String, ByVal KeynoteGUID As String, ByVal KeynoteID_Custom As String, ByVal KeynoteText As String, ByVal PeopleGUID_UpdatedBy As String, ByVal IsDeleted As Boolean, ByVal IsActive As Boolean) As System.Threading.Tasks.Task(Of System.Xml.Linq.XElement)
        
    End Interface
    
End Namespace
