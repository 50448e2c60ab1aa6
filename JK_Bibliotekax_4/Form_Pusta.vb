''' <summary>
''' The base form of the library's windows: a top and a bottom status strip, hidden until the form shows
''' them, the status label on the bottom one, and the options menu opened with the right mouse button.
''' </summary>
Public Class Form_Pusta
    Inherits Form

    Public SS_Gorny As New StatusStrip With {.Dock = DockStyle.Top, .Visible = False}
    Public SS_Dolny As New StatusStrip With {.Dock = DockStyle.Bottom, .Visible = False}
    Public TSL_Status As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
    Public _Form_Opcje As New ContextMenuStrip

    Public Sub New()
        SS_Dolny.Items.Add(TSL_Status)
        _Form_Opcje.Items.Add("Opcje...", Nothing, Sub()
                                                       Using f As New Module_Konfiguracja.Form_Konfiguracja
                                                           f.ShowDialog(Me)
                                                       End Using
                                                   End Sub)
        ContextMenuStrip = _Form_Opcje
        Controls.Add(SS_Gorny)
        Controls.Add(SS_Dolny)
    End Sub
End Class
