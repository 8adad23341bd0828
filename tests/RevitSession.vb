Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports MasterKeyver2_2022

''' <summary>
''' A Revit session on the stand-in, set up as ExtApp.OnStartup and ApplicationInitialized leave
''' it (ExtApp itself cannot be created under Mono: it holds a WPF page), with one project open
''' and its view active.
''' </summary>
Public Class RevitSession
    Public ReadOnly App As Application
    Public ReadOnly UIApp As UIApplication
    Public ReadOnly UICApp As UIControlledApplication
    Public ReadOnly Doc As Document

    ''' <summary>
    ''' Mono's WCF client can wait out its timeout when a synchronous call is made on a thread that
    ''' holds WinForms' synchronization context, so the tests' threads keep none.
    ''' </summary>
    Shared Sub New()
        WindowsFormsSynchronizationContext.AutoInstall = False
    End Sub

    Public Sub New(Optional pathName As String = "C:\Projects\Tower.rvt")
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        App = New Application()
        UICApp = New UIControlledApplication(App)
        SharedVars.RevitInstanceGUID = Guid.NewGuid.ToString
        SharedVars.revitVer = App.VersionNumber
        SharedVars.journalFile = IO.Path.Combine(IO.Path.GetTempPath(), "masterKey-tests-journal.txt")
        IO.Directory.CreateDirectory(TempFolder)
        SharedVars.sharedUIApp = UICApp
        UIApp = New UIApplication(App)
        SharedVars.formapp = UIApp
        Doc = App.OpenDocument(pathName)
        UIApp.ActivateView(Doc)
        SharedVars.formdoc = Doc
    End Sub

    ''' <summary>
    ''' The session's folder under %TEMP%\masterKey.
    ''' </summary>
    Public Shared ReadOnly Property TempFolder As String
        Get
            Return My.Computer.FileSystem.SpecialDirectories.Temp & "\masterKey\" & SharedVars.RevitInstanceGUID
        End Get
    End Property
End Class
