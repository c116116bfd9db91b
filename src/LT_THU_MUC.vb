''' <summary>
''' Wraps folder checks, listings, creation and a folder picker as shared functions. Most of them
''' test existence with Ton_tai first, so a missing folder gives an empty result instead of an
''' error.
''' </summary>
Public Class LT_THU_MUC
    Public Shared Xuat_thu_nghiem As Boolean = True

    Public Shared Function Ton_tai(ByVal Duong_dan As String) As Boolean
        Ton_tai = System.IO.Directory.Exists(Duong_dan)
    End Function

    ''' <summary>
    ''' Lists only files directly inside the folder. With Dt True the list holds FileInfo objects,
    ''' otherwise full path strings, and a missing folder gives an empty list.
    ''' </summary>
    Public Shared Function Danh_sach_tap_tin(ByVal Duong_dan As String, Optional ByVal Dt As Boolean = False) As ArrayList
        Dim M As New ArrayList
        If Ton_tai(Duong_dan) Then
            Dim Dk As New IO.DirectoryInfo(Duong_dan)
            For Each K In Dk.GetFiles()
                If Dt Then
                    M.Add(K)
                Else
                    M.Add(K.FullName)
                End If
            Next
        End If
        Return M
    End Function

    ''' <summary>
    ''' Same pattern as Danh_sach_tap_tin but for immediate subfolders, giving DirectoryInfo objects
    ''' or full paths.
    ''' </summary>
    Public Shared Function Danh_sach_thu_muc_con(ByVal Duong_dan As String, Optional ByVal Dt As Boolean = False) As ArrayList
        Dim M As New ArrayList
        If Ton_tai(Duong_dan) Then
            Dim Dk As New IO.DirectoryInfo(Duong_dan)
            For Each K In Dk.GetDirectories()
                If Dt Then
                    M.Add(K)
                Else
                    M.Add(K.FullName)
                End If
            Next
        End If
        Return M
    End Function

    Public Shared Function Chon_thu_muc() As String
        Dim S As String = "", D As New FolderBrowserDialog
        If D.ShowDialog = DialogResult.OK Then
            S = D.SelectedPath
        End If
        Return S
    End Function

    ''' <summary>
    ''' Returns True only when it created the folder. An existing folder returns False with no
    ''' message, so False alone does not mean an error.
    ''' </summary>
    Public Shared Function Tao_thu_muc(ByVal Duong_dan As String) As Boolean
        Dim H As Boolean = False
        If Not Ton_tai(Duong_dan) Then
            Try
                System.IO.Directory.CreateDirectory(Duong_dan)
                H = True
            Catch ex As Exception
                H = False
                MsgBox("Lỗi tạo thư mục " & Duong_dan & vbCrLf & ex.Message)
            End Try
        End If
        Tao_thu_muc = H
    End Function

    ''' <summary>
    ''' Returns the process working directory, which need not be the program's own folder.
    ''' </summary>
    Public Shared Function Thu_muc_hien_hanh() As String
        Thu_muc_hien_hanh = System.IO.Directory.GetCurrentDirectory()
    End Function
End Class
