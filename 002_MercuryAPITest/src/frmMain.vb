''' <summary>
''' Works as a launcher menu whose six button handlers all follow one pattern: hide this window,
''' open a different form with ShowDialog, and wait until it closes. The Using block disposes that
''' form when the dialog ends, and only then does Me.Show bring the menu back. This way only one of
''' the opened forms is on screen at a time. The handlers share no fields, so they can run in any
''' order and any number of times.
''' </summary>
Public Class frmMain


    Private Sub btnInitialize_Click(sender As Object, e As EventArgs) Handles InitializeButton.Click
        Me.Hide()
        Using frmInitializeWindow As New frmInitialize
            frmInitializeWindow.ShowDialog()
        End Using
        Me.Show()
    End Sub

    Private Sub btnTagDuplicate_Click(sender As Object, e As EventArgs) Handles TagDuplicateButton.Click
        Me.Hide()
        Using frmTagDuplicateWindow As New frmDuplicate
            frmTagDuplicateWindow.ShowDialog()
        End Using
        Me.Show()
    End Sub

    Private Sub btnMassTagClear_Click(sender As Object, e As EventArgs) Handles MassTagClearButton.Click
        Me.Hide()
        Using frmMassTagClearWindow As New frmMassTagClear
            frmMassTagClearWindow.ShowDialog()
        End Using
        Me.Show()
    End Sub

    Private Sub btnForm1_Click(sender As Object, e As EventArgs) Handles Form1Button.Click
        Me.Hide()
        Using Form1Window As New Form1
            Form1Window.ShowDialog()
        End Using
        Me.Show()
    End Sub

    Private Sub btnfrmSearch_Click(sender As Object, e As EventArgs) Handles SearchButton.Click
        Me.Hide()
        Using frmSearchWindow As New frmSearch
            frmSearchWindow.ShowDialog()
        End Using
        Me.Show()
    End Sub

    Private Sub btnFlashFW_Click(sender As Object, e As EventArgs) Handles FlashFirmwareButton.Click
        Me.Hide()
        Using frmFlashFWWindow As New frmFlashFirmware
            frmFlashFWWindow.ShowDialog()
        End Using
        Me.Show()
    End Sub
End Class
