''' <summary>The files of FolderName whose names match FileNameMask, in name order.</summary>
Public Class CFileList
    Public Property FileNameMask As String = "*"
    Public Property FolderName As String = ""

    Public ReadOnly Property FileCount As Integer
        Get
            Return Files().Length
        End Get
    End Property

    ''' <summary>The name, without its folder, of the file at index, counted from 1.</summary>
    Public ReadOnly Property FileName(ByVal index As Integer) As String
        Get
            Return Path.GetFileName(Files()(index - 1))
        End Get
    End Property

    Private Function Files() As String()
        Dim names As String() = Directory.GetFiles(FolderName, FileNameMask)

        Array.Sort(names, StringComparer.OrdinalIgnoreCase)
        Return names
    End Function
End Class
