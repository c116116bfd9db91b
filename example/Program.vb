Module Program
    ' Creates the folder given as the argument (or picked in the folder dialog), writes a plain and
    ' an MBook file in it, then lists its files with the text that Doc_van_ban reads back.
    <STAThread>
    Sub Main(ByVal Tham_so() As String)
        Dim Thu_muc As String = If(Tham_so.Length > 0, Tham_so(0), LT_THU_MUC.Chon_thu_muc())
        If Thu_muc = "" Then Return
        LT_THU_MUC.Tao_thu_muc(Thu_muc)
        LT_TAP_TIN.Ghi_van_ban(IO.Path.Combine(Thu_muc, "ghi_chu.txt"), "Xin chào từ LUU_TRU")
        LT_TAP_TIN.Tao_tap_tin_MBook(IO.Path.Combine(Thu_muc, "Sach.MBook"), "Sach", "S01", "Truyện Kiều")
        For Each Tap_tin As String In LT_THU_MUC.Danh_sach_tap_tin(Thu_muc)
            Console.WriteLine(Tap_tin & ": " & LT_TAP_TIN.Doc_van_ban(Tap_tin))
        Next
    End Sub
End Module
