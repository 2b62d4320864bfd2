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
            Dim changed As Boolean = False
            Using assembly As AssemblyDefinition = AssemblyDefinition.ReadAssembly(target, New ReaderParameters With {.InMemory = True})
                Dim module1 As ModuleDefinition = assembly.MainModule
                For Each ref As TypeReference In module1.GetTypeReferences()
                    If ref.Namespace = "System.Data.OleDb" AndAlso ref.Scope.Name = "System.Data" Then
                        Dim scope As AssemblyNameReference = module1.AssemblyReferences.FirstOrDefault(Function(a) a.Name = standIn.Name)
                        If scope Is Nothing Then
                            scope = New AssemblyNameReference(standIn.Name, standIn.Version)
                            module1.AssemblyReferences.Add(scope)
                        End If
                        ref.Scope = scope
                        changed = True
                    End If
                Next
                If changed Then
                    assembly.Write(target)
                    Console.WriteLine("relinked OleDb in " & target)
                End If
            End Using
        Next
        Return 0
    End Function

End Module
