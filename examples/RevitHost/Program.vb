' Example host: does Revit's part for the add-in on the Revit stand-in (stubs/RevitAPI), and no more.
Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.UI

Module Program

    ''' <summary>
    ''' Reads the add-in manifest (the argument, or the one beside this program), starts the add-in,
    ''' opens a project, runs the ribbon's commands and the manifest's commands, idles and shuts down.
    ''' </summary>
    Function Main(args As String()) As Integer
        Dim manifest As String = If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MasterKeyver2_2022.addin"))
        Dim addIns = XDocument.Load(manifest).Root.Elements("AddIn").ToList()
        Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(manifest))
        Dim app As New Application()
        Dim uicApp As New UIControlledApplication(app)
        Try
            Dim entry = addIns.First(Function(a) a.Attribute("Type").Value = "Application")
            Dim addIn As Assembly = Assembly.LoadFrom(Path.Combine(folder, entry.Element("Assembly").Value))
            Console.WriteLine("Loading " & entry.Element("FullClassName").Value & " from " & addIn.Location)
            Dim extApp = CType(Activator.CreateInstance(addIn.GetType(entry.Element("FullClassName").Value, True)), IExternalApplication)
            Console.WriteLine("OnStartup: " & extApp.OnStartup(uicApp).ToString())
            uicApp.ControlledApplication.RaiseApplicationInitialized()

            Dim uiApp As New UIApplication(app)
            Dim doc = app.OpenDocument(Path.Combine(Path.GetTempPath(), "Sample Project.rvt"))
            uiApp.ActivateView(doc)
            uiApp.Idle()

            For Each panel In uicApp.GetRibbonPanels()
                For Each button In panel.GetItems().OfType(Of PushButton)()
                    RunCommand(Assembly.LoadFrom(button.AssemblyName), button.ClassName, uiApp)
                Next
            Next
            For Each cmdEntry In addIns.Where(Function(a) a.Attribute("Type").Value = "Command")
                RunCommand(Assembly.LoadFrom(Path.Combine(folder, cmdEntry.Element("Assembly").Value)), cmdEntry.Element("FullClassName").Value, uiApp)
            Next
            uiApp.Idle()

            Console.WriteLine("OnShutdown: " & extApp.OnShutdown(uicApp).ToString())
            Return 0
        Catch ex As Exception
            While TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing
                ex = ex.InnerException
            End While
            Console.WriteLine("The add-in stopped: " & ex.GetType().FullName & ": " & ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' What Revit does when the user presses a button: creates the command class and runs Execute.
    ''' </summary>
    Private Sub RunCommand(addIn As Assembly, className As String, uiApp As UIApplication)
        Dim command = CType(Activator.CreateInstance(addIn.GetType(className, True)), IExternalCommand)
        Dim message As String = ""
        Console.WriteLine(className & ": " & command.Execute(New ExternalCommandData(uiApp), message, New Autodesk.Revit.DB.ElementSet()).ToString())
    End Sub

End Module
