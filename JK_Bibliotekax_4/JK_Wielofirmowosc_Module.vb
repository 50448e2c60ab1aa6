Public Module JK_Wielofirmowosc_Module
    ''' <summary>
    ''' Fills the form's ComboBox_Bazy_Wielofirmowosc with the companies that the database lists and
    ''' selects the first; the further arguments are taken and not used.
    ''' </summary>
    Public Sub JK_OPT_Wielofirmowosc(_Form As Object, ParamArray _Opcje() As Object)
        Dim bazy As ComboBox = _Form.ComboBox_Bazy_Wielofirmowosc
        bazy.Items.Clear()
        For Each r As DataRow In Tabela_Select("Baz_Nazwa", "cdn.Bazy", "", "Baz_Nazwa").Rows
            bazy.Items.Add(r(0))
        Next
        If bazy.Items.Count > 0 Then bazy.SelectedIndex = 0
    End Sub
End Module
