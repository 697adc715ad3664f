''' <summary>
''' A dialog that records whether the user confirmed it: OK sets the public bOK flag and closes the
''' form, while Cancel closes it and leaves the flag False.
''' </summary>
Public Class GardenPath

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Starts False, so any way of closing other than OK leaves it False.
    ''' </summary>
    Public bOK As Boolean = False

    Private Sub bt_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_OK.Click
        ' Set before Close so the flag is already True when the form closes.
        bOK = True
        Me.Close()
    End Sub

    Private Sub bt_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bt_Cancel.Click
        Me.Close()
    End Sub
    Private Sub GardenPath_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub tb_RadiusOfTile_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tb_RadiusOfTile.TextChanged

    End Sub

    Private Sub rb_Lightweight_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_Lightweight.CheckedChanged

    End Sub
End Class
