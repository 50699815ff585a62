' Stand-in for FileCheck.exe, the outside checksum tool that Form1 runs and that can't be had
' here. It knows only the two forms Form1 calls, and computes its answers from the files:
'   FileCheck "<file>"                prints "Checksum: <MD5 of the file in hex>"
'   FileCheck -v "<folder>" "<list>"  checks the folder against a list of "<md5> *<path>" lines
' Wrong arguments and errors go to stderr with a non-zero exit code.
Imports System.IO
Imports System.Security.Cryptography

Module FileCheck
    Function Main(args As String()) As Integer
        Try
            If args.Length = 1 Then
                Console.WriteLine("Checksum: " & Md5Of(args(0)))
            ElseIf args.Length = 3 AndAlso args(0) = "-v" Then
                Dim mismatching As Integer = 0
                Dim notFound As Integer = 0
                For Each line As String In File.ReadAllLines(args(2))
                    If line.Trim = "" Then Continue For
                    ' md5sum's format: the hash, a space, then "*" (binary) or " " (text) and the path.
                    If line.IndexOf(" "c) <> 32 Then Throw New InvalidDataException("Malformed line in checksum list: " & line)
                    Dim path As String = System.IO.Path.Combine(args(1), line.Substring(34).Replace("\"c, System.IO.Path.DirectorySeparatorChar))
                    If Not File.Exists(path) Then
                        notFound += 1
                    ElseIf Md5Of(path) <> line.Substring(0, 32).ToLower Then
                        mismatching += 1
                    End If
                Next
                If mismatching = 0 AndAlso notFound = 0 Then
                    Console.WriteLine("No deviations found!")
                Else
                    Console.WriteLine("{0} files have mismatching checksums, {1} files were not found!", mismatching, notFound)
                End If
            Else
                Console.Error.WriteLine("Usage: FileCheck ""<file>"" | FileCheck -v ""<folder>"" ""<list>""")
                Return 2
            End If
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
            Return 1
        End Try
    End Function

    Private Function Md5Of(filename As String) As String
        Using md5 As MD5 = MD5.Create(), stream As FileStream = File.OpenRead(filename)
            Return BitConverter.ToString(md5.ComputeHash(stream)).Replace("-", "").ToLower
        End Using
    End Function
End Module
