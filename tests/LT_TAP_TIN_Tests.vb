''' <summary>
''' Exercises the LT_TAP_TIN file helpers against real files, each test in its own fresh temporary
''' folder so that no test sees another's files. Calls that open a dialog are wrapped in
''' Tra_loi_khi_mo, which must be set up before the call because the dialog blocks until it is
''' answered; the lambda then types a name or presses a button. Round trips cover both the plain
''' text path and the encoded path, which is gzip with two byte ranges swapped. The text of a
''' message box is read by reflection to check how errors are reported.
''' </summary>
Public Class LT_TAP_TIN_Tests
    ''' <summary>
    ''' The diacritics check that the text survives the encoding round trip intact, and the length
    ''' keeps the compressed file past 61 bytes, which the swap loop below needs.
    ''' </summary>
    Private Const Van_ban As String = "Tiếng Việt có dấu: ă â đ ê ô ơ ư, Ừ, Ậ. Một hai ba bốn năm sáu bảy tám chín mười."

    <Fact>
    Public Sub Chon_tap_tin_ghi_mo_trong_thu_muc_va_tra_ve_ten_da_go()
        Dim P As String = Thu_muc_tam()
        Assert.Equal(Path.Combine(P, "moi.txt"), Tra_loi_khi_mo(Sub(F) Go_ten_va_bam(F, "moi.txt", "Save"), Function() LT_TAP_TIN.Chon_tap_tin_ghi(P)))
        ' Pressing Cancel yields an empty string rather than a path.
        Assert.Equal("", Tra_loi_khi_mo(Sub(F) Bam(F, "Cancel"), Function() LT_TAP_TIN.Chon_tap_tin_ghi(P)))
    End Sub

    <Fact>
    Public Sub Chon_tap_tin_doc_mo_trong_thu_muc_va_tra_ve_tap_tin_da_chon()
        Dim P As String = Thu_muc_tam()
        File.WriteAllText(Path.Combine(P, "co.txt"), "c")
        Assert.Equal(Path.Combine(P, "co.txt"), Tra_loi_khi_mo(Sub(F) Go_ten_va_bam(F, "co.txt", "Open"), Function() LT_TAP_TIN.Chon_tap_tin_doc(P)))
    End Sub

    <Fact>
    Public Sub Ton_tai_phan_biet_tap_tin_co_va_khong_co()
        Dim P As String = Path.Combine(Thu_muc_tam(), "a.txt")
        Assert.False(LT_TAP_TIN.Ton_tai(P))
        File.WriteAllText(P, "a")
        Assert.True(LT_TAP_TIN.Ton_tai(P))
    End Sub

    <Fact>
    Public Sub Van_ban_thuong_ghi_doc_nguyen_ven()
        Dim P As String = Path.Combine(Thu_muc_tam(), "thuong.txt")
        Assert.True(LT_TAP_TIN.Ghi_van_ban(P, Van_ban))
        Assert.Equal(Van_ban, File.ReadAllText(P))
        Assert.Equal(Van_ban, LT_TAP_TIN.Doc_van_ban(P))
        ' A missing file reads as "" instead of throwing.
        Assert.Equal("", LT_TAP_TIN.Doc_van_ban(P & ".khong_co"))
    End Sub

    <Fact>
    Public Sub Van_ban_ma_hoa_la_gzip_doi_cho_byte_0_10_voi_50_60()
        Dim P As String = Thu_muc_tam()
        Dim Co_co As String = Path.Combine(P, "co_co.dat"), Theo_ten As String = Path.Combine(P, "Sach.MBook")
        Assert.True(LT_TAP_TIN.Ghi_van_ban(Co_co, Van_ban, True))
        Assert.True(LT_TAP_TIN.Ghi_van_ban(Theo_ten, Van_ban))
        ' A .MBook name alone selects the encoded format and gives the same bytes as passing True.
        Assert.Equal(File.ReadAllBytes(Co_co), File.ReadAllBytes(Theo_ten))
        Assert.Equal(Van_ban, LT_TAP_TIN.Doc_van_ban(Co_co, True))
        Assert.Equal(Van_ban, LT_TAP_TIN.Doc_van_ban(Theo_ten))

        Dim B() As Byte = File.ReadAllBytes(Co_co)
        ' The gzip magic 31,139 sits at offset 50, which shows the header was moved out of
        ' position 0.
        Assert.Equal(New Byte() {31, 139}, {B(50), B(51)})
        ' Swapping 0..10 with 50..60 a second time restores the stream, so B(0)↔B(50) brings 31
        ' back to the front and the plain GZipStream below must decode it to the original text.
        For S As Integer = 0 To 10
            Dim K As Byte = B(S) : B(S) = B(S + 50) : B(S + 50) = K
        Next
        Using R As New StreamReader(New Compression.GZipStream(New MemoryStream(B), Compression.CompressionMode.Decompress))
            Assert.Equal(Van_ban, R.ReadToEnd())
        End Using

        ' Under 51 bytes nothing is swapped.
        LT_TAP_TIN.Ghi_van_ban(Co_co, "ngắn", True)
        B = File.ReadAllBytes(Co_co)
        Assert.True(B.Length < 51)
        Assert.Equal(New Byte() {31, 139}, B.Take(2))
        Assert.Equal("ngắn", LT_TAP_TIN.Doc_van_ban(Co_co, True))

        ' A file not in the format reads as "" and shows no message.
        File.WriteAllText(Co_co, Van_ban)
        Dim Co_cua_so As Boolean = False
        ' The callback only sets the flag, so the assert below would catch any window that opened.
        Assert.Equal("", Tra_loi_khi_mo(Sub(F) Co_cua_so = True, Function() LT_TAP_TIN.Doc_van_ban_ma_hoa(Co_co)))
        Assert.False(Co_cua_so)
    End Sub

    <Fact>
    Public Sub Thu_muc_cua_tap_tin_co_that()
        Dim P As String = Thu_muc_tam()
        Dim Tap_tin As String = Path.Combine(P, "a.txt")
        File.WriteAllText(Tap_tin, "a")
        Assert.Equal(P, LT_TAP_TIN.Thu_muc(Tap_tin))
        ' A directory path and a missing file both give "", so only existing files report their
        ' folder.
        Assert.Equal("", LT_TAP_TIN.Thu_muc(P))
        Assert.Equal("", LT_TAP_TIN.Thu_muc(Path.Combine(P, "khong_co.txt")))
    End Sub

    <Fact>
    Public Sub Sao_chep_ghi_chong_bo_qua_nguon_thieu_va_bao_loi_khi_khong_ghi_chong()
        Dim P As String = Thu_muc_tam()
        Dim Nguon As String = Path.Combine(P, "nguon.txt"), Dich As String = Path.Combine(P, "dich.txt")
        File.WriteAllText(Nguon, "moi")
        File.WriteAllText(Dich, "cu")
        Assert.True(LT_TAP_TIN.Sao_chep(Nguon, Dich))
        Assert.Equal("moi", File.ReadAllText(Dich))

        ' A missing source counts as success and creates nothing.
        Assert.True(LT_TAP_TIN.Sao_chep(Path.Combine(P, "khong_co.txt"), Path.Combine(P, "khac.txt")))
        Assert.False(File.Exists(Path.Combine(P, "khac.txt")))

        File.WriteAllText(Dich, "cu")
        Dim Thong_bao As String = ""
        ' Mono's message box keeps its text in a private field.
        Dim Doc_roi_dong As Action(Of Form) = Sub(F)
            Thong_bao = F.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(F)
            Bam(F, "OK")
        End Sub
        ' With overwrite False onto an existing target, the copy fails, a message box opens and
        ' the target keeps its old content.
        Assert.False(Tra_loi_khi_mo(Doc_roi_dong, Function() LT_TAP_TIN.Sao_chep(Nguon, Dich, False)))
        Assert.StartsWith("Lỗi khi sao chép " & Nguon & " Đến " & Dich & vbCrLf, Thong_bao)
        Assert.Equal("cu", File.ReadAllText(Dich))
    End Sub

    <Fact>
    Public Sub Chuoi_luu_tru_tra_ve_nhu_cu()
        Assert.Equal(Van_ban, LT_TAP_TIN.Giai_ma_luu_tru(LT_TAP_TIN.Ma_hoa_luu_tru(Van_ban)))
    End Sub

    <Fact>
    Public Sub Tao_tap_tin_MBook_ghi_xml_doc_duoc()
        Dim P As String = Path.Combine(Thu_muc_tam(), "Sach.MBook")
        LT_TAP_TIN.Tao_tap_tin_MBook(P, "Sach", "S01", "Truyện Kiều")
        Dim D As New Xml.XmlDocument
        D.LoadXml(LT_TAP_TIN.Doc_van_ban(P))
        Dim Goc As Xml.XmlElement = D.DocumentElement
        Assert.Equal("Sach", Goc.Name)
        Assert.Equal("S01", Goc.GetAttribute("Ma_so"))
        Assert.Equal("Truyện Kiều", Goc.GetAttribute("Ten"))
        ' Both dates are written as today's date in the current culture's string form.
        Assert.Equal(CStr(Today), Goc.GetAttribute("Ngay_tao_lap"))
        Assert.Equal(CStr(Today), Goc.GetAttribute("Ngay_cap_nhat"))
    End Sub
End Class
