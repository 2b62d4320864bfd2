' Build step of the System.Data.OleDb stand-in, for non-Windows builds: the projects compile
' against .NET Framework's System.Data; this points each given assembly's references to types of
' namespace System.Data.OleDb at the stand-in assembly instead. Assemblies with no such
' reference are left untouched, so running it twice is the same as once.
' Usage: Relink.exe <stand-in assembly> <assembly>...
Imports System.IO
Imports Mono.Cecil

Module Relink

    Function Main(ByVal args As String()) As Integer
        Dim standIn As AssemblyNameDefinition = AssemblyDefinition.ReadAssembly(args(0)).Name
        For Each target As String In args.Skip(1)
            If Path.GetFileName(target) = Path.GetFileName(args(0)) Then Continue For
            Using assembly As AssemblyDefinition = AssemblyDefinition.ReadAssembly(target, New ReaderParameters With {.InMemory = True})
                Dim module1 As ModuleDefinition = assembly.MainModule
                Dim refs As TypeReference() = module1.GetTypeReferences().Where(Function(r) r.Namespace = "System.Data.OleDb" AndAlso r.Scope.Name = "System.Data").ToArray()
                If refs.Length > 0 Then
                    Dim scope As AssemblyNameReference = module1.AssemblyReferences.FirstOrDefault(Function(a) a.Name = standIn.Name)
                    If scope Is Nothing Then
                        scope = New AssemblyNameReference(standIn.Name, standIn.Version)
                        module1.AssemblyReferences.Add(scope)
                    End If
                    For Each ref As TypeReference In refs
                        ref.Scope = scope
                    Next
                    assembly.Write(target)
                    Console.WriteLine("relinked OleDb in " & target)
                End If
            End Using
        Next
        Return 0
    End Function

End Module
