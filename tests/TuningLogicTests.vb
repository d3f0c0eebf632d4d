' TuningLogic's public calls that no control starts, and the rules the jobs rest on.
Public Class TuningLogicTests
    <Fact>
    Public Sub MonitorValuesForEachModuleType()
        Dim form As MainForm = Insert("sfp")
        Dim tuning As TuningLogic = form.tuning
        ' Each reading comes back as a list; SFP and XFP give one value, QSFP one per lane.
        Assert.Equal({25.5}, tuning.GetTemperatureValue(form.codingBox))
        Assert.Equal({3.3}, tuning.GetVoltageValue(form.codingBox))
        Assert.Equal({12.0}, tuning.GetCurrentValue(form.codingBox))
        Assert.Equal({0.0}, tuning.GetTXValue(form.codingBox))
        Assert.Equal({-3.02}, tuning.GetRXValue(form.codingBox))

        ' Insert hands back the same default form, so tuning keeps reading through the new box
        ' that Insert installs.
        form = Insert("xfp")
        Assert.Equal({-25.0}, tuning.GetTemperatureValue(form.codingBox))
        Assert.Equal({3.3}, tuning.GetVoltageValue(form.codingBox))
        Assert.Equal({12.0}, tuning.GetCurrentValue(form.codingBox))
        Assert.Equal({0.0}, tuning.GetTXValue(form.codingBox))
        Assert.Equal({-3.02}, tuning.GetRXValue(form.codingBox))

        form = Insert("qsfp")
        Assert.Equal({25.5}, tuning.GetTemperatureValue(form.codingBox))
        Assert.Equal({3.3}, tuning.GetVoltageValue(form.codingBox))
        ' Take(3) compares the first three lanes only.
        Assert.Equal({12.0, 12.0, 13.0}, CType(tuning.GetCurrentValue(form.codingBox), List(Of Double)).Take(3))
        Assert.Equal({0.0, 0.0, -0.97}, CType(tuning.GetTXValue(form.codingBox), List(Of Double)).Take(3))
        Assert.Equal({0.0, -3.02, -3.98}, CType(tuning.GetRXValue(form.codingBox), List(Of Double)).Take(3))

        ' With no image the box reports no module and every module read gives FF bytes, which the
        ' temperature call turns into 88.88.
        Environment.SetEnvironmentVariable("SQXBOX_IMAGE", Nothing)
        Assert.Equal({88.88}, tuning.GetTemperatureValue(New SQXBox))
    End Sub

    <Fact>
    Public Sub PowerReadingOfZeroGives9999()
        Dim form As MainForm = Insert("qsfp")
        ' Lane 3 of the qsfp image holds a zero power reading.
        Assert.Equal(99.99, form.tuning.GetTXValue(form.codingBox)(3))
        Assert.Equal(99.99, form.tuning.GetRXValue(form.codingBox)(3))
    End Sub

    <Theory>
    <InlineData("sfp")>
    <InlineData("xfp")>
    <InlineData("qsfp")>
    Public Sub ThresholdsForEachModuleType(ByVal image As String)
        Dim form As MainForm = Insert(image)
        Dim tuning As TuningLogic = form.tuning
        ' All three images hold thresholds that convert to the same numbers, so one set of
        ' expectations covers each module type.
        Assert.Equal({80.0, -20.0, 75.0, -15.0}, tuning.GetTemperatureThresholdValues(form.codingBox))
        Assert.Equal({3.6, 3.0, 3.5, 3.1}, tuning.GetVoltageThresholdValues(form.codingBox))
        Assert.Equal({40.0, 8.0, 36.0, 10.0}, tuning.GetCurrentThresholdValues(form.codingBox))
        Assert.Equal({3.97, -6.99, 3.01, -6.03}, tuning.GetTXThresholdValues(form.codingBox))
        Assert.Equal({0.0, -20.0, -0.97, -16.99}, tuning.GetRXThresholdValues(form.codingBox))
    End Sub

    <Fact>
    Public Sub PowerCallsSwitchBitZeroAndKeepTheOtherBits()
        Dim form As MainForm = Insert("sfp")
        Dim box As SQXBox = form.codingBox
        Dim powerOn As Boolean = False
        ' Presets control bits 2 and 5 (0x24) so the asserts show only bit 0 changing.
        box.wrI2C(&H38, 1, {&H24})
        form.tuning.TurnPowerOn(box, powerOn)
        ' 0x25 is 0x24 with bit 0 set.
        Assert.Equal("25", box.rdI2C(&H38, 0, 1, 1, 1))
        form.tuning.TogglePower(box, powerOn)
        Assert.Equal("24", box.rdI2C(&H38, 0, 1, 1, 1))
        Assert.False(powerOn)
        ' A cycle with no wait ends with bit 0 clear, as it was before the cycle.
        form.tuning.PowerCycle(box, powerOn, 0)
        Assert.Equal("24", box.rdI2C(&H38, 0, 1, 1, 1))
        form.tuning.TurnPowerOff(box, True)
        Assert.Equal("24", box.rdI2C(&H38, 0, 1, 1, 1))
    End Sub

    <Fact>
    Public Sub QsfpChecksumUpdateWritesTheCheckCodeAndPowerCycles()
        Dim form As MainForm = Insert("qsfp")
        Dim box As SQXBox = form.codingBox
        box.wrI2C(&H38, 1, {&H1})
        ' Returns True; the check code lands at byte 0xBF, just past the summed bytes 128 to 190.
        Assert.True(form.tuning.UpdateQSFPCRC1Checksum(box))
        ' Bytes 128 to 190 of page 0 hold only the part number, whose bytes sum to 0x4E2.
        Assert.Equal("E2", box.rdI2C(80, &HBF, 1, 1, 1))
        ' Bit 0 is set again after the power cycle that the update performs.
        Assert.Equal("01", box.rdI2C(&H38, 0, 1, 1, 1))
    End Sub

    <Fact>
    Public Sub QsfpChannelBelowZeroIsWrittenAsSignByteAndReadBack()
        Dim form As MainForm = Insert("qsfp")
        Dim box As SQXBox = form.codingBox
        form.tuning.WriteChannel(80, 136, -3, box)
        ' Selects page 18 (0x12) so the read at 136 sees the paged bytes.
        box.wrI2C(80, 127, {18})
        ' -3 as a 16-bit two's-complement value is 0xFFFD: sign byte FF, then FD.
        Assert.Equal("FFFD", box.rdI2C(80, 136, 2, 1, 1))
        Assert.Equal(-3, CInt(form.tuning.ReadChannel(80, 136, box)))
    End Sub

    <Fact>
    Public Sub QsfpWithUnknownSpacingIsNotTuneable()
        ' The extra line writes 0x30 at address 80, page 18, byte 128, a spacing code unlike the
        ' 0x40 or 0x50 that the spacing buttons set.
        Dim form As MainForm = Insert("qsfp", "50 12 80 30")
        form.MainForm_Shown(form, EventArgs.Empty)
        Assert.Equal("Not a tuneable", form.lblCurrentWavelength.Text)
        ' Without a known spacing no grid is built and Tune is disabled.
        Assert.False(form.tuning.gridLoaded)
        Assert.False(form.btnChangeChannel.Enabled)
    End Sub
End Class
