' Orders strings, directories and files by name; the directory and file overloads pass Name to the
' String overload.
Namespace SortComparers
''' <summary>
''' 辞書順
''' </summary>
Public Class DictionaryComparer
    Implements IComparer(Of String)
    Implements IComparer(Of IO.DirectoryInfo)
    Implements IComparer(Of IO.FileInfo)

    Public Function Compare(x As String, y As String) As Integer Implements IComparer(Of String).Compare
        ' String.Compare is culture-aware and goes character by character, so "file10" sorts
        ' before "file2"; Nothing sorts before any string.
        Return String.Compare(x, y)
    End Function

    Public Function Compare(x As IO.DirectoryInfo, y As IO.DirectoryInfo) As Integer Implements IComparer(Of IO.DirectoryInfo).Compare
        Return Compare(x.Name, y.Name)
    End Function

    Public Function Compare(x As IO.FileInfo, y As IO.FileInfo) As Integer Implements IComparer(Of IO.FileInfo).Compare
        Return Compare(x.Name, y.Name)
    End Function

End Class
End Namespace
