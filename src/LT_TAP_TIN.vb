''' <summary>
''' Gathers shared helpers for picking, reading, writing and copying files. Text is saved either as
''' plain text or in a packed form. Written text is gzip-compressed in memory, has a fixed set of
''' byte pairs swapped by Ma_hoa_nhi_phan, and is then saved. Reading runs the same swap again and
''' then decompresses. Doc_van_ban and Ghi_van_ban choose the form, and any path containing "MBook"
''' is always packed, so reads and writes of such paths stay matched. Tao_tap_tin_MBook builds a
''' one-element XML text and saves it through Ghi_van_ban.
''' </summary>
Public Class LT_TAP_TIN
    Public Shared Function Chon_tap_tin_ghi(Optional ByVal Thu_muc As String = "") As String
        Dim S As String = "", D As New SaveFileDialog
        ' Shows a save dialog that starts in Thu_muc when one is given, and returns the chosen
        ' path, or an empty string if the user cancels.
        If Thu_muc <> "" Then D.InitialDirectory = Thu_muc
        If D.ShowDialog = DialogResult.OK Then
            S = D.FileName
        End If
        Return S
    End Function

    Public Shared Function Chon_tap_tin_doc(Optional ByVal Thu_muc As String = "", Optional ByVal Kieu As String = "") As String
        Dim S As String = "", D As New OpenFileDialog
        If Thu_muc <> "" Then D.InitialDirectory = Thu_muc
        ' Kieu only sets the extension added to a name typed without one; it does not filter the
        ' files listed.
        If Kieu <> "" Then D.DefaultExt = Kieu
        If D.ShowDialog = DialogResult.OK Then
            S = D.FileName
        End If
        Return S
    End Function

    Public Shared Function Ton_tai(ByVal Duong_dan As String) As Boolean
        Ton_tai = System.IO.File.Exists(Duong_dan)
    End Function

    Public Shared Function Doc_van_ban(ByVal Duong_dan As String, Optional ByVal Ma_hoa As Boolean = False) As String
        Dim V As String = ""
        ' A missing file gives an empty string with no message, the same result as an empty file.
        If Ton_tai(Duong_dan) Then
            ' The "MBook" test is case-sensitive and matches anywhere in the path, folder names
            ' included.
            If Ma_hoa Or Duong_dan.Contains("MBook") Then
                V = Doc_van_ban_ma_hoa(Duong_dan)
            Else
                V = Doc_van_ban_khong_ma_hoa(Duong_dan)
            End If
        End If
        Return V
    End Function

    Public Shared Function Ghi_van_ban(ByVal Duong_dan As String, ByVal Noi_dung As String, Optional ByVal Ma_hoa As Boolean = False) As Boolean
        Dim H As Boolean = True
        If Ma_hoa Or Duong_dan.Contains("MBook") Then
            H = Ghi_van_ban_ma_hoa(Duong_dan, Noi_dung)
        Else
            H = Ghi_van_ban_khong_ma_hoa(Duong_dan, Noi_dung)
        End If
        Return H
    End Function

    Public Shared Function Ghi_van_ban_khong_ma_hoa(ByVal Duong_dan As String, ByVal Noi_dung As String)
        Dim H As Boolean = True
        Try
            Dim W As New System.IO.StreamWriter(Duong_dan)
            W.Write(Noi_dung)
            W.Close()
        Catch ex As Exception
            H = False
            MsgBox("Lỗi ghi tập tin văn bản  " & Duong_dan & vbCrLf & ex.Message)
        End Try
        Ghi_van_ban_khong_ma_hoa = H
    End Function

    Public Shared Function Ghi_van_ban_ma_hoa(ByVal Duong_dan As String, ByVal Chuoi As String) As Boolean
        Dim H As Boolean = True
        Try
            ' so 1 buoc nen du lieu
            Dim MS As New System.IO.MemoryStream
            Dim GZ As New System.IO.Compression.GZipStream(MS, System.IO.Compression.CompressionMode.Compress)
            Dim Vr As New System.IO.StreamWriter(GZ)
            Vr.Write(Chuoi)
            Vr.Flush()
            ' Closing the writer closes the gzip stream, which writes its final block and trailer
            ' into MS. ToArray is taken after this so the bytes form complete gzip data, and
            ' ToArray still works on a closed MemoryStream.
            Vr.Close()
            ' so 2 doc du lieu
            Dim M() As Byte = MS.ToArray
            MS.Close()
            ' so 3 ma hoa
            Ma_hoa_nhi_phan(M)
            ' so 4 ghi du lieu
            Dim FS As New System.IO.FileStream(Duong_dan, IO.FileMode.Create)
            ' The stream was opened with FileMode.Create, which already replaced any existing file
            ' before this write.
            FS.Write(M, 0, M.Length)
            FS.Flush()
            FS.Close()
        Catch ex As Exception
            H = False
            MsgBox("Lỗi ghi " & Duong_dan & vbCrLf & ex.Message)
        End Try
        Ghi_van_ban_ma_hoa = H
    End Function

    Public Shared Function Doc_van_ban_khong_ma_hoa(ByVal Duong_dan As String) As String
        Try
            Dim K As New System.IO.StreamReader(Duong_dan)
            Doc_van_ban_khong_ma_hoa = K.ReadToEnd
            K.Close()
        Catch ex As Exception
            Doc_van_ban_khong_ma_hoa = ""
            MsgBox("Lỗi đọc  tập tin văn bản  " & Duong_dan & vbCrLf & ex.Message)
        End Try
    End Function

    Public Shared Function Doc_van_ban_ma_hoa(ByVal Duong_dan As String) As String
        Dim V As String
        Try
            ' Doc tap tin nhi phan
            Dim FS As New System.IO.FileStream(Duong_dan, IO.FileMode.Open, IO.FileAccess.Read)
            ' The buffer holds the whole file, since T(Length - 1) declares Length elements.
            Dim T(CInt(FS.Length) - 1) As Byte
            FS.Read(T, 0, FS.Length)
            FS.Close()
            ' Running the swap a second time restores the original order, because the pairs (0,50)
            ' to (10,60) never overlap and each swap undoes itself.
            Ma_hoa_nhi_phan(T)
            ' cho ten lua gunzip
            Dim MS As New System.IO.MemoryStream(T)
            Dim GZ As New System.IO.Compression.GZipStream(MS, System.IO.Compression.CompressionMode.Decompress)
            Dim VR As New System.IO.StreamReader(GZ)
            V = VR.ReadToEnd
            VR.Close()
        Catch ex As Exception
            ' Any failure, including bytes that are not valid gzip, returns an empty string
            ' without a message, unlike the plain reader.
            V = ""
        End Try
        Doc_van_ban_ma_hoa = V
    End Function

    ''' <summary>
    ''' Swaps byte S with byte S + 50 for S from 0 to 10, but only where S + 50 lies inside the
    ''' array. For example, a 55-byte array swaps pairs (0,50) through (4,54), and arrays of 50
    ''' bytes or fewer stay as they are. The change is made in place.
    ''' </summary>
    Protected Shared Sub Ma_hoa_nhi_phan(ByVal N() As Byte)
        Dim S As Integer = 0
        ' Buoc so 1
        ' doi cho
        Dim B As Byte
        For S = 0 To 10
            If S < N.Length AndAlso S + 50 < N.Length Then
                B = N(S)
                N(S) = N(S + 50)
                N(S + 50) = B
            End If
        Next
    End Sub

    Public Shared Function Thu_muc(ByVal Duong_dan As String) As String
        Dim P As String = ""
        ' Returns the full path of the folder holding the file, or an empty string if the file
        ' does not exist.
        If Ton_tai(Duong_dan) Then
            Dim F As New System.IO.FileInfo(Duong_dan)
            P = F.Directory.FullName
        End If
        Thu_muc = P
    End Function

    Public Shared Function Sao_chep(ByVal Nguon As String, ByVal Dich As String, Optional ByVal Ghi_chong As Boolean = True) As Boolean
        Dim H As Boolean = True
        ' When the source is missing, nothing is copied and True is still returned; False means
        ' only that the copy itself threw.
        If Ton_tai(Nguon) Then
            Try
                ' With Ghi_chong True an existing target is overwritten; with False an existing
                ' target makes the copy throw and return False.
                System.IO.File.Copy(Nguon, Dich, Ghi_chong)
            Catch ex As Exception
                H = False
                MsgBox("Lỗi khi sao chép " & Nguon & " Đến " & Dich & vbCrLf & ex.Message)
            End Try
        End If
        Sao_chep = H
    End Function


    ' Quan ly chuoi luu tru
    Public Shared Function Ma_hoa_luu_tru(ByVal Chuoi As String) As String
        ' Returns the string unchanged, as Giai_ma_luu_tru does, so the pair round-trips exactly.
        Ma_hoa_luu_tru = Chuoi
    End Function

    Public Shared Function Giai_ma_luu_tru(ByVal Chuoi As String) As String
        Giai_ma_luu_tru = Chuoi
    End Function

    ' Tao mot tap tin MBook
    Public Shared Sub Tao_tap_tin_MBook(ByVal Duong_dan As String, ByVal Loai As String, ByVal Ma_so As String, ByVal Ten As String)
        Dim D As New System.Xml.XmlDocument
        Dim T As System.Xml.XmlElement = D.CreateElement(Loai)
        D.AppendChild(T)
        T.SetAttribute("Ma_so", Ma_so)
        T.SetAttribute("Ten", Ten)
        ' Today is turned into text using the current culture's date format, so the stored value
        ' depends on machine settings.
        T.SetAttribute("Ngay_tao_lap", Today)
        T.SetAttribute("Ngay_cap_nhat", Today)
        ' The file is packed only if the path contains "MBook", since the call leaves Ma_hoa at
        ' False.
        Ghi_van_ban(Duong_dan, D.OuterXml)
    End Sub


End Class
