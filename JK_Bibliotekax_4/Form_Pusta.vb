' The programs' base form: a status strip with the status label and the button that opens the
' options panel.
Public Class Form_Pusta
    Inherits Form

    Public StatusStrip1 As New StatusStrip
    Public TSL_Status As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}
    Public WithEvents TSB_Opcje As New ToolStripButton("Opcje")
    ''' <summary>
    ''' The panel starts hidden, and only Pokaz fills and shows it.
    ''' </summary>
    Public _Form_Opcje As New Form_Opcje With {.Visible = False}

    Public Sub New()
        StatusStrip1.Items.AddRange({TSL_Status, TSB_Opcje})
        Controls.Add(_Form_Opcje)
        Controls.Add(StatusStrip1)
    End Sub

    ''' <summary>
    ''' Clicking again while the panel is open hides it without saving, and the next Pokaz reloads
    ''' the stored values, so unsaved edits are lost.
    ''' </summary>
    Private Sub TSB_Opcje_Click(sender As Object, e As EventArgs) Handles TSB_Opcje.Click
        If _Form_Opcje.Visible Then
            _Form_Opcje.Visible = False
        Else
            _Form_Opcje.Pokaz()
        End If
    End Sub
End Class

Public Module Form_Pusta_Module

    ''' <summary>
    ''' Puts the icon and text on the status label of the form given.
    ''' </summary>
    Public Sub TSL_Status_Ustaw_IkoneTekst(_Form As Form_Pusta, _Ikona As Image, _Tekst As String, _Opcja As Boolean, _Opcja2 As Boolean)
        _Form.TSL_Status.Image = _Ikona
        _Form.TSL_Status.Text = _Tekst
    End Sub
End Module
