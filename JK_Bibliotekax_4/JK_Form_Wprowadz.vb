''' <summary>
''' An input window: the question in Label, the answer in TextBox; OK gives DialogResult.OK, Anuluj Cancel.
''' </summary>
Public Class JK_Form_Wprowadz
    Inherits Form_Pusta

    Public Label As New System.Windows.Forms.Label With {.AutoSize = True, .Location = New Point(12, 30)}
    ''' <summary>
    ''' Anchored left and right, the box widens with the window; 12 + 260 = 272 leaves a 12-pixel
    ''' margin in the 284-wide client area.
    ''' </summary>
    Public TextBox As New System.Windows.Forms.TextBox With {.Location = New Point(12, 75), .Width = 260, .Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top}

    Public Sub New()
        ClientSize = New Size(284, 140)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ' With the default 75-pixel width, OK ends at 191 and Anuluj at 272, so both keep a
        ' 12-pixel right margin.
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(116, 105), .Anchor = AnchorStyles.Right Or AnchorStyles.Bottom}
        Dim anuluj As New Button With {.Text = "Anuluj", .DialogResult = DialogResult.Cancel, .Location = New Point(197, 105), .Anchor = AnchorStyles.Right Or AnchorStyles.Bottom}
        Controls.AddRange({Label, TextBox, ok, anuluj})
        ' Enter and Esc then close the dialog with the buttons' DialogResult.
        AcceptButton = ok
        CancelButton = anuluj
    End Sub
End Class
