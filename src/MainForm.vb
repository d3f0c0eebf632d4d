' The main window: the inserted module's channel grid, its current channel, part and serial
' number and TX/RX thresholds, which TuningLogic fills through the form's default instance.
Public Class MainForm
    Friend codingBox As New SQXBox
    Friend tuning As New TuningLogic
    Friend startingFrequency As Decimal
    Friend endingFrequency As Decimal
    Friend channelList As Dictionary(Of Integer, Dictionary(Of String, String))
    Friend laserOn As Boolean

    Friend Sub MainForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        tuning.GenerateGrid(startingFrequency, endingFrequency, codingBox, channelList, laserOn)
    End Sub

    ' Writes the selected row's grid label as the channel, at the register GenerateGrid reads it
    ' from, then reloads the grid so the labels show the channel read back.
    Friend Sub btnChangeChannel_Click(sender As Object, e As EventArgs) Handles btnChangeChannel.Click
        If lstvWavelengths.SelectedItems.Count = 0 Then Return
        Dim channel As Integer = CInt(lstvWavelengths.SelectedItems(0).Text)
        If Not codingBox.SFPNotInserted Then
            tuning.WriteChannel(81, 144, channel, codingBox)
        ElseIf Not codingBox.QSFPNotInserted Then
            tuning.WriteChannel(80, 136, channel, codingBox)
        Else
            tuning.WriteChannel(80, 112, channel, codingBox)
        End If
        tuning.GenerateGrid(startingFrequency, endingFrequency, codingBox, channelList, laserOn)
    End Sub

    Friend Sub btnLaser_Click(sender As Object, e As EventArgs) Handles btnLaser.Click
        tuning.ToggleLaser(codingBox, laserOn)
    End Sub

    Friend Sub btn50ghz_Click(sender As Object, e As EventArgs) Handles btn50ghz.Click
        tuning.SetQSFPGridSpacing(codingBox, True)
        tuning.GenerateGrid(startingFrequency, endingFrequency, codingBox, channelList, laserOn)
    End Sub

    Friend Sub btn100ghz_Click(sender As Object, e As EventArgs) Handles btn100ghz.Click
        tuning.SetQSFPGridSpacing(codingBox, False)
        tuning.GenerateGrid(startingFrequency, endingFrequency, codingBox, channelList, laserOn)
    End Sub
End Class
