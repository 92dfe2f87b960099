' Walks the directory tree under a start path and collects each folder whose path ends with a
' given suffix. ModSearch runs the walk over C:\ for res_mods and prints each match, then the
' count.
Option Compare Text

Imports System

Public Class MySearch

    ''' <summary>
    ''' The walk is depth-first with an explicit stack instead of recursion. Matched folders are
    ''' still entered, and under Option Compare Text both the exclusions and the suffix test ignore
    ''' case.
    ''' </summary>
    Shared Function GetFoldersRecursive(ByVal initial As String, ByVal Search As String) As List(Of String)

        Dim result As List(Of String) = New List(Of String)
        Dim stack As New Stack(Of String)

        stack.Push(initial)

        Do While (stack.Count > 0)

            Dim dir As String = stack.Pop()

            Try

                ' DoEvents keeps the UI responsive during a long scan. A folder whose listing
                ' throws is skipped without notice.
                System.Windows.Forms.Application.DoEvents()

                ' Loop through all subdirectories and add them to the stack.
                Dim directoryName As String
                For Each directoryName In System.IO.Directory.GetDirectories(dir)
                    ' Excluded folders are neither reported nor entered, so their whole subtrees
                    ' are skipped.
                    If Left(directoryName, 10) <> "C:\windows" And Left(directoryName, 15) <> "C:\$Recycle.Bin" Then
                        stack.Push(directoryName)
                        'goes through folder
                        If Right(directoryName, Len(Search)) = Search Then
                            result.Add(directoryName)
                        End If
                    End If
                Next

            Catch ex As Exception

            End Try

        Loop

        Return result

    End Function

End Class

Module ModSearch

    Public Sub Search()

        Dim result As List(Of String) = MySearch.GetFoldersRecursive("C:\", "res_mods")

        For Each directoryName As String In result
            Console.WriteLine(directoryName)
        Next

        Console.WriteLine(result.Count)

    End Sub

End Module
