<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the real Mono windows that the library opens: a Windows Forms Timer started before the
''' call finds the open form, hands it to Tra_loi once, and closes it if it is still open after that.
''' </summary>
Module Hop_thoai
    Public Function Tra_loi_khi_mo(Of T)(ByVal Tra_loi As Action(Of Form), ByVal Goi As Func(Of T)) As T
        Dim Da_tra_loi As Boolean = False
        Dim Hen As New Timer With {.Interval = 200}
        AddHandler Hen.Tick, Sub()
                                 If Application.OpenForms.Count = 0 Then Return
                                 Dim F As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                 If Da_tra_loi Then
                                     F.Close()
                                     Return
                                 End If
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

    ' The file dialogs' name box is the one combo box that can be typed into.
    Public Sub Go_ten_tap_tin(ByVal F As Form, ByVal Ten As String)
        F.Controls.OfType(Of ComboBox)().First(Function(C) C.DropDownStyle = ComboBoxStyle.DropDown).Text = Ten
    End Sub

    ' Mono's message box keeps its text in a private field.
    Public Function Noi_dung_thong_bao(ByVal F As Form) As String
        Return F.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(F)
    End Function

    Public Function Thu_muc_tam() As String
        Dim P As String = IO.Path.Combine(IO.Path.GetTempPath(), "LUU_TRU_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(P)
        Return P
    End Function
End Module
