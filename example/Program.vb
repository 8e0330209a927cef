' The example host: does Revit's part of the start and no more. It reads the add-in manifest, loads
' the assembly it names, creates the class it names, calls OnStartup with the Revit stand-in's
' UIControlledApplication, raises ApplicationInitialized, opens a stand-in document and prints what
' the add-in did.
Imports System.Reflection
Imports System.Xml.Linq
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.ExternalService
Imports Autodesk.Revit.UI

Module Program

    Sub Main()
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        ' Only the first AddIn element of the manifest's root is read. If it is missing, Element
        ' returns Nothing and the .Value access throws. The same happens if any of the Assembly,
        ' FullClassName and AddInId children used below is missing.
        Dim manifest As XElement = XDocument.Load(Path.Combine(folder, "Masterkey2026Revit.addin")).Root.Element("AddIn")
        Dim assemblyFile As String = Path.Combine(folder, manifest.Element("Assembly").Value)
        Dim className As String = manifest.Element("FullClassName").Value
        Console.WriteLine("Manifest: " & assemblyFile & " / " & className & " (AddInId " & manifest.Element("AddInId").Value & ")")

        ' LoadFrom loads the assembly from the manifest's path. CreateInstance returns Nothing
        ' when no type of that full name is found, so a wrong FullClassName surfaces as a
        ' NullReferenceException at OnStartup.
        Dim addIn As Assembly = Assembly.LoadFrom(assemblyFile)
        Dim app As IExternalApplication = CType(addIn.CreateInstance(className), IExternalApplication)
        Dim uiApp As New UIControlledApplication()

        Dim result As Result = app.OnStartup(uiApp)
        Console.WriteLine("OnStartup returned " & result.ToString())
        If result <> Result.Succeeded Then Console.WriteLine("OnStartup stopped early; the journal below says where (without WPF, as under Mono: at the ribbon icons).")

        ' Panels and servers are listed whatever OnStartup returned, so a failed start still shows
        ' what it managed to register before stopping.
        For Each panel As RibbonPanel In uiApp.GetRibbonPanels()
            Console.WriteLine("Ribbon panel '" & panel.Name & "': " & String.Join(", ", panel.GetItems().Select(Function(i) i.Name)))
        Next
        If uiApp.GetRibbonPanels().Count = 0 Then Console.WriteLine("No ribbon panel was added.")

        Dim service As ExternalService.ExternalService = ExternalServiceRegistry.GetService(ExternalServices.BuiltInExternalServices.ExternalResourceService)
        Console.WriteLine("External resource servers: " & service.GetRegisteredServerIds().Count.ToString() & " " & String.Join(", ", service.GetRegisteredServerIds().Select(Function(id) service.GetServer(id).GetName())))
        Console.WriteLine("Updaters: " & String.Join(", ", UpdaterRegistry.GetRegisteredUpdaterInfos().Select(Function(u) u.UpdaterName)))

        ' The journal path is read by reflection from a public shared field after OnStartup, so it
        ' holds whatever OnStartup left there. GetValue gets Nothing as its target because the
        ' field is shared.
        Dim journalFile As String = CStr(addIn.GetType("Masterkey2026Revit.SharedCode").GetField("journalFile").GetValue(Nothing))
        Console.WriteLine("Journal: " & journalFile)

        uiApp.ControlledApplication.RaiseApplicationInitialized()
        Console.WriteLine("ApplicationInitialized raised.")

        Dim doc As Document = uiApp.ControlledApplication.OpenDocumentFile("Example.rvt")
        ' The server count is printed again after ApplicationInitialized and the document open,
        ' which shows whether those steps registered servers beyond the ones counted before.
        Console.WriteLine("Opened " & doc.PathName & "; servers registered now: " & service.GetRegisteredServerIds().Count.ToString())

        If journalFile IsNot Nothing AndAlso File.Exists(journalFile) Then
            Console.WriteLine("--- journal ---")
            ' Reverse, Take(12), Reverse keeps the last twelve lines in their original order, and
            ' a shorter journal is printed whole.
            For Each line As String In File.ReadAllLines(journalFile).Reverse().Take(12).Reverse()
                Console.WriteLine(line)
            Next
        End If
    End Sub

End Module
