<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the real Mono windows that the library opens: a Windows Forms Timer started before the
''' call hands the open form to Tra_loi once, then closes it if it is still open.
''' </summary>
Module Hop_thoai
    Public Function Tra_loi_khi_mo(Of T)(ByVal Tra_loi As Action(Of Form), ByVal Goi As Func(Of T)) As T
        Dim Da_tra_loi As Boolean = False
        Dim Hen As New Timer With {.Interval = 200}
        AddHandler Hen.Tick, Sub()
            If Application.OpenForms.Count = 0 Then Return
            Dim F As Form = Application.OpenForms(Application.OpenForms.Count - 1)
            If Da_tra_loi Then F.Close() : Return
            Da_tra_loi = True
            Try
                Tra_loi(F)
            Catch
                F.Close()
            End Try
        End Sub
        Hen.Start()
        Try
            Return Goi()
        Finally
            Hen.Dispose()
        End Try
    End Function

    Public Sub Bam(ByVal F As Form, ByVal Nut As String)
        F.Controls.OfType(Of Button)().First(Function(B) B.Text = Nut).PerformClick()
    End Sub

    ' The file dialogs' name box is their one combo box that takes typing.
    Public Sub Go_ten_va_bam(ByVal F As Form, ByVal Ten As String, ByVal Nut As String)
        F.Controls.OfType(Of ComboBox)().First(Function(C) C.DropDownStyle = ComboBoxStyle.DropDown).Text = Ten
        Bam(F, Nut)
    End Sub

    Public Function Thu_muc_tam() As String
        Thu_muc_tam = IO.Path.Combine(IO.Path.GetTempPath(), "LUU_TRU_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Thu_muc_tam)
    End Function
End Module
