' Orders strings, directories and files by name through the Windows shell's logical string
' comparison; the directory and file overloads pass Name to the String overload.
Imports System.Runtime.InteropServices

Namespace SortComparers
''' <summary>
''' 自然順
''' </summary>
Public Class NaturalComparer
    Implements IComparer(Of String)
    Implements IComparer(Of IO.DirectoryInfo)
    Implements IComparer(Of IO.FileInfo)

    ''' <summary>
    ''' Binds the Unicode entry point in shlwapi.dll, so this runs only on Windows.
    ''' </summary>
    <DllImport("shlwapi.dll", EntryPoint:="StrCmpLogicalW", ExactSpelling:=True, CharSet:=CharSet.Unicode)>
    Private Shared Function StrCmpLogicalW(x As String, y As String) As Integer
    End Function

    Public Function Compare(x As String, y As String) As Integer Implements IComparer(Of String).Compare
        ' Digit runs compare as numbers, so "file2" sorts before "file10".
        Return StrCmpLogicalW(x, y)
    End Function

    Public Function Compare(x As IO.DirectoryInfo, y As IO.DirectoryInfo) As Integer Implements IComparer(Of IO.DirectoryInfo).Compare
        Return Compare(x.Name, y.Name)
    End Function

    Public Function Compare(x As IO.FileInfo, y As IO.FileInfo) As Integer Implements IComparer(Of IO.FileInfo).Compare
        Return Compare(x.Name, y.Name)
    End Function

End Class
End Namespace
