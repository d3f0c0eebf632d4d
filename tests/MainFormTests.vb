' The main form's jobs as a person starts them: the grid when the window is shown, Tune, Laser and
' the QSFP spacing buttons.
Public Class MainFormTests
    <Fact>
    Public Sub ShownWindowLoadsTheGridChannelAndThresholds()
        ' Insert points SQXBOX_IMAGE at the sfp image and gives the shared default form a fresh
        ' box with the laser flag off, so writes from earlier tests don't carry over.
        Dim form As MainForm = Insert("sfp")
        form.MainForm_Shown(form, EventArgs.Empty)

        ' Showing the window runs GenerateGrid, which fills the 96-row list and every label
        ' checked below from the module's memory.
        Assert.Equal(96, form.lstvWavelengths.Items.Count)
        Assert.Equal("1565.09", form.lblCurrentWavelength.Text)
        Assert.Equal("H15", form.lblITUChannel.Text)
        Assert.Equal("191.55", form.lblFrequency.Text)
        Assert.Equal("TUNE-SFP-C96", form.lblPartNumber.Text.Trim())
        Assert.Equal("SN21SFP000123", form.lblSerialNumber.Text.Trim())
        Assert.Equal({"3.97", "-6.99", "3.01", "-6.03"}, {form.lblTxHighAlarm.Text, form.lblTxLowAlarm.Text, form.lblTxHighWarning.Text, form.lblTxLowWarning.Text})
        Assert.Equal({"0", "-20", "-0.97", "-16.99"}, {form.lblRxHighAlarm.Text, form.lblRxLowAlarm.Text, form.lblRxHighWarning.Text, form.lblRxLowWarning.Text})
        ' The temperature thresholds are held in tuning.tempThresholdValues rather than in a
        ' label; index 0 is the high alarm, 80 as in the threshold test.
        Assert.Equal(80.0, form.tuning.tempThresholdValues(0))
        Assert.True(form.tuning.gridLoaded)
        Assert.True(form.btnChangeChannel.Enabled)
        Assert.Equal("Tune", form.btnChangeChannel.Text)
    End Sub

    <Fact>
    Public Sub TuneWritesTheSelectedChannelAndShowsItAsCurrent()
        Dim form As MainForm = Insert("sfp")
        form.MainForm_Shown(form, EventArgs.Empty)
        ' The selection only sticks because Insert gave the list a handle; Row finds the item
        ' whose label text is 12.
        Row(form, 12).Selected = True
        form.btnChangeChannel_Click(form.btnChangeChannel, EventArgs.Empty)

        ' Selects upper page 2 of address 81 through register 127, where the SFP channel 12 is
        ' expected as the two bytes 00 0C.
        form.codingBox.wrI2C(81, 127, {2})
        Assert.Equal("000C", form.codingBox.rdI2C(81, 144, 2, 1, 1))
        ' Tune reloads the grid, so the current wavelength now equals the third column of row 12.
        Assert.Equal(Row(form, 12).SubItems(2).Text, form.lblCurrentWavelength.Text)
        Assert.Equal("191.90", form.lblFrequency.Text)
    End Sub

    <Fact>
    Public Sub LaserButtonSwitchesTheTxBitBothWays()
        Dim form As MainForm = Insert("sfp")
        form.btnLaser_Click(form.btnLaser, EventArgs.Empty)
        ' Register 0 of port 0x38 reads back the last byte written to register 1; 0x20 is bit 5
        ' alone.
        Assert.Equal("20", form.codingBox.rdI2C(&H38, 0, 1, 1, 1))
        Assert.Equal("Laser On", form.btnLaser.Text)

        form.btnLaser_Click(form.btnLaser, EventArgs.Empty)
        Assert.Equal("00", form.codingBox.rdI2C(&H38, 0, 1, 1, 1))
        Assert.Equal("Laser Off", form.btnLaser.Text)
    End Sub

    <Fact>
    Public Sub SpacingButtonsRebuildTheQsfpGrid()
        ' Channel 61 is within the 96 rows but above the highest label, 60.
        Dim form As MainForm = Insert("qsfp", "50 12 88 003D")
        ' The extra image line stores 00 3D, that is 61, at address 0x50, page 0x12, byte 0x88:
        ' register 136 of page 18, where Tune writes a QSFP channel.
        form.MainForm_Shown(form, EventArgs.Empty)
        Assert.Equal(96, form.lstvWavelengths.Items.Count)
        Assert.Equal("Not a valid channel", form.lblCurrentWavelength.Text)
        Assert.True(form.btnChangeChannel.Enabled)

        form.btn100ghz_Click(form.btn100ghz, EventArgs.Empty)
        Assert.Equal(&H50, CInt(form.tuning.GetQSFPGridSpacing(form.codingBox)))
        ' 100 GHz halves the grid to 48 rows and disables its own button; 50 GHz below restores 96
        ' rows.
        Assert.Equal(48, form.lstvWavelengths.Items.Count)
        Assert.False(form.btn100ghz.Enabled)

        form.btn50ghz_Click(form.btn50ghz, EventArgs.Empty)
        Assert.Equal(&H40, CInt(form.tuning.GetQSFPGridSpacing(form.codingBox)))
        Assert.Equal(96, form.lstvWavelengths.Items.Count)
        Assert.False(form.btn50ghz.Enabled)
    End Sub
End Class
