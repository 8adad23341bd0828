Option Strict On
Option Explicit On


Namespace MKSvr

    ''' <summary>
    ''' The specification service's contract as MKSvr.SpecDocExportClient uses it: the operations of
    ''' MKWebSvr.ISpecDocExport under this client's own configuration name.
    ''' </summary>
    <System.ServiceModel.ServiceContractAttribute(Namespace:="http://specservice.example/svc", ConfigurationName:="MKSvr.ISpecDocExport")>
    Public Interface ISpecDocExport
        Inherits MasterKeyver2_2022.MKWebSvr.ISpecDocExport
    End Interface

End Namespace
