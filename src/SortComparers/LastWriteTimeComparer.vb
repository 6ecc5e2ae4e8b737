' Orders dates, directories and files by last write time; the directory and file overloads pass
' LastWriteTime to the DateTime overload.
Namespace SortComparers
Public Class LastWriteTimeComparer
    Implements IComparer(Of DateTime)
    Implements IComparer(Of IO.DirectoryInfo)
    Implements IComparer(Of IO.FileInfo)

    Public Function Compare(x As DateTime, y As DateTime) As Integer Implements IComparer(Of DateTime).Compare
        Return DateTime.Compare(x, y)
    End Function

    Public Function Compare(x As IO.DirectoryInfo, y As IO.DirectoryInfo) As Integer Implements IComparer(Of IO.DirectoryInfo).Compare
        ' Equal write times compare as zero, so the order of such entries is left to the sort.
        Return Compare(x.LastWriteTime, y.LastWriteTime)
    End Function

    Public Function Compare(x As IO.FileInfo, y As IO.FileInfo) As Integer Implements IComparer(Of IO.FileInfo).Compare
        Return Compare(x.LastWriteTime, y.LastWriteTime)
    End Function

End Class
End Namespace
