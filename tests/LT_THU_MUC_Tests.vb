''' <summary>
''' Tests the LT_THU_MUC folder helpers on real temporary folders: existence checks, nested
''' creation, top-level listings returned as paths or as FileInfo/DirectoryInfo objects, the folder
''' picker answered through Tra_loi_khi_mo, and the working directory. Listings of a missing folder
''' come back empty rather than throwing.
''' </summary>
Public Class LT_THU_MUC_Tests
    <Fact>
    Public Sub Ton_tai_phan_biet_thu_muc_co_va_khong_co()
        Dim P As String = Thu_muc_tam()
        Assert.True(LT_THU_MUC.Ton_tai(P))
        Assert.False(LT_THU_MUC.Ton_tai(Path.Combine(P, "khong_co")))
    End Sub

    <Fact>
    Public Sub Tao_thu_muc_long_nhau_roi_bao_False_khi_da_co()
        Dim P As String = Path.Combine(Thu_muc_tam(), "a", "b")
        Assert.True(LT_THU_MUC.Tao_thu_muc(P))
        Assert.True(Directory.Exists(P))
        ' Creating a folder that already exists returns False, so the result reports whether
        ' anything was made.
        Assert.False(LT_THU_MUC.Tao_thu_muc(P))
    End Sub

    <Fact>
    Public Sub Danh_sach_tap_tin_chi_lay_cap_tren()
        Dim P As String = Thu_muc_tam()
        File.WriteAllText(Path.Combine(P, "a.txt"), "a")
        Directory.CreateDirectory(Path.Combine(P, "con"))
        File.WriteAllText(Path.Combine(P, "con", "c.txt"), "c")
        ' Only a.txt is listed, and con/c.txt one level down is left out.
        Assert.Equal({Path.Combine(P, "a.txt")}, LT_THU_MUC.Danh_sach_tap_tin(P).Cast(Of String)())
        ' Passing True returns FileInfo objects instead of path strings.
        Assert.Equal("a.txt", Assert.IsType(Of FileInfo)(Assert.Single(LT_THU_MUC.Danh_sach_tap_tin(P, True))).Name)
        Assert.Empty(LT_THU_MUC.Danh_sach_tap_tin(Path.Combine(P, "khong_co")))
    End Sub

    <Fact>
    Public Sub Danh_sach_thu_muc_con_chi_lay_cap_tren()
        Dim P As String = Thu_muc_tam()
        Directory.CreateDirectory(Path.Combine(P, "x", "chau"))
        File.WriteAllText(Path.Combine(P, "tap_tin.txt"), "t")
        ' The grandchild x/chau and the file are both excluded.
        Assert.Equal({Path.Combine(P, "x")}, LT_THU_MUC.Danh_sach_thu_muc_con(P).Cast(Of String)())
        Assert.Equal("x", Assert.IsType(Of DirectoryInfo)(Assert.Single(LT_THU_MUC.Danh_sach_thu_muc_con(P, True))).Name)
        Assert.Empty(LT_THU_MUC.Danh_sach_thu_muc_con(Path.Combine(P, "khong_co")))
    End Sub

    <Fact>
    Public Sub Chon_thu_muc_tra_ve_thu_muc_da_chon_hoac_rong_khi_huy()
        ' Mono's folder tree selects a path below the home folder, not one in /tmp.
        Dim P As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "LUU_TRU_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(P)
        Try
            Dim Chon_P As Action(Of Form) = Sub(F)
                Dim Cay As Object = F.Controls.OfType(Of TreeView)().First()
                ' Declared as Object so SelectedPath is bound late at run time, since the plain
                ' TreeView type has no such member.
                Cay.SelectedPath = P
                Bam(F, "OK")
            End Sub
            Assert.Equal(P, Tra_loi_khi_mo(Chon_P, AddressOf LT_THU_MUC.Chon_thu_muc))
            Assert.Equal("", Tra_loi_khi_mo(Sub(F) Bam(F, "Cancel"), AddressOf LT_THU_MUC.Chon_thu_muc))
        Finally
            ' Delete without recursion works here because the test put nothing inside P.
            Directory.Delete(P)
        End Try
    End Sub

    <Fact>
    Public Sub Thu_muc_hien_hanh_theo_thu_muc_lam_viec()
        Dim Cu As String = Directory.GetCurrentDirectory()
        Dim P As String = Thu_muc_tam()
        Try
            Directory.SetCurrentDirectory(P)
            Assert.Equal(P, LT_THU_MUC.Thu_muc_hien_hanh())
        Finally
            ' Restoring the working directory keeps later tests, which run one at a time,
            ' unaffected.
            Directory.SetCurrentDirectory(Cu)
        End Try
    End Sub
End Class
