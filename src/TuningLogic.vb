' Reads and sets the wavelength channel of an inserted optical module over I2C through an SQXBox,
' and reads its live monitor values and alarm thresholds. Each routine first branches on the box's
' SFP, XFP and QSFP not-inserted flags to pick the device address (80 or 81), the register offsets
' and, where needed, a page written to register 127 before reading. GenerateGrid is the main entry
' point. It reads the frequency range and spacing, fills a channel dictionary and the main form's
' list view, and reads the current channel with the laser briefly on. It then loads the shared
' threshold fields and sets gridLoaded. ReadChannel and WriteChannel share one two-byte channel
' encoding, and the Calculate routines turn two-byte readings, first byte high, into degrees,
' volts, milliamps and dBm.
Imports System.Text
Imports HardwareCommLibrary

''' <summary>
''' The module handle is passed into every call, so the only state kept between calls is the
''' threshold fields and gridLoaded.
''' </summary>
Public Class TuningLogic
    ''' <summary>
    ''' These threshold lists are filled by GenerateGrid, one from each matching Get*ThresholdValues
    ''' call, and they stay Nothing until a grid has loaded.
    ''' </summary>
    Public txThresholdValues = Nothing
    Public rxThresholdValues = Nothing
    Public tempThresholdValues = Nothing
    Public currentThresholdValues = Nothing
    Public voltageThresholdValues = Nothing
    ''' <summary>
    ''' This is False while GenerateGrid runs and set True only after the grid, channel and
    ''' thresholds are loaded; an early return for a non-tunable QSFP leaves it False.
    ''' </summary>
    Public gridLoaded = False


    ''' <summary>
    ''' Combines two 16-bit registers: the word at startByte is the whole part and the word at
    ''' startByte+2 is the fraction in units of 1/10000, so 00BF then 0DAC gives 191 + 3500/10000 =
    ''' 191.35. On address 81, page 2 is selected through register 127 first.
    ''' </summary>
    Public Function ReadFreq(ByVal location As Byte, ByVal startByte As Byte, ByRef codingBox As SQXBox) As String
        If location = 81 Then
            codingBox.wrI2C(81, 127, {2})
        End If
        Dim wholeHex As String = codingBox.rdI2C(location, startByte, 2, 1, 1)
        Dim fractionHex As String
        Dim whole As Integer
        Dim fraction As Integer
        whole = Convert.ToInt32(wholeHex, 16)
        fractionHex = codingBox.rdI2C(location, startByte + 2, 2, 1, 1)
        fraction = Convert.ToInt32(fractionHex, 16)
        ' In VB, Integer / Integer yields a Double, so the fraction is kept; the string form drops
        ' trailing zeros, so 194.30 comes back as 194.3.
        Return (whole + (fraction / 10000)).ToString
    End Function

    ''' <summary>
    ''' Returns the channel number, with the Integer converted implicitly to the String return type.
    ''' QSFP modules keep a signed channel in two bytes on page 18, and the other types keep an
    ''' unsigned two-byte value.
    ''' </summary>
    Public Function ReadChannel(ByVal location As Byte, ByVal channelLocation As Integer, ByRef codingBox As SQXBox) As String
        If location = 81 Then
            ' For address 81, page 2 is selected, with a half-second pause before and after the
            ' write.
            Threading.Thread.Sleep(500)
            codingBox.wrI2C(81, 127, {2})
            Threading.Thread.Sleep(500)
        End If
        Dim currentChannel As Integer
        Dim channelHex As String
        If Not codingBox.QSFPNotInserted Then
            ' Selects page 18 on address 80 for the read; the New Byte(0) {} write below is a
            ' one-element array holding 0, which sets register 127 back to page 0.
            codingBox.wrI2C(80, 127, {18})
            channelHex = codingBox.rdI2C(location, channelLocation, 2, 1, 1)
            ' The high byte acts as a sign byte: the channel is low minus high, minus one more
            ' when the high byte is FF. So 0005 gives 5, FFFF gives 255 - 255 - 1 = -1 and FFFE
            ' gives 254 - 255 - 1 = -2, which inverts WriteChannel's encoding.
            currentChannel = Convert.ToInt32(channelHex.Substring(2, 2), 16) - Convert.ToInt32(channelHex.Substring(0, 2), 16)
            currentChannel = IIf(channelHex.Substring(0, 2).Equals("FF"), currentChannel - 1, currentChannel)
            codingBox.wrI2C(80, 127, New Byte(0) {})
        Else
            channelHex = codingBox.rdI2C(location, channelLocation, 2, 1, 1)
            ' Without a QSFP, the two bytes are read as one unsigned number, so 000C gives 12.
            currentChannel = Convert.ToInt32(channelHex, 16)
        End If
        Return currentChannel
    End Function

    ''' <summary>
    ''' Reads 16 bytes from address 80 starting at 40 plus offset and returns them as a hex string.
    ''' GenerateGrid passes 128 for every non-SFP module, reading from 168, and turns the result
    ''' into text with HexToASCII.
    ''' </summary>
    Public Function GetPartNumber(ByRef codingBox As SQXBox, Optional ByVal offset As Integer = 0) As String
        Return codingBox.rdI2C(80, 40 + offset, 16, 1, 1)
    End Function

    ''' <summary>
    ''' Same as GetPartNumber but starting at 68, or 196 with the offset of 128.
    ''' </summary>
    Public Function GetSerialNumber(ByRef codingBox As SQXBox, Optional ByVal offset As Integer = 0) As String
        Return codingBox.rdI2C(80, 68 + offset, 16, 1, 1)
    End Function

    ''' <summary>
    ''' Writes a channel in the layout ReadChannel decodes. For QSFP, it pauses, selects page 18,
    ''' writes a sign byte and a low byte, then returns to page 0. Otherwise it writes a zero high
    ''' byte and then the channel as the low byte.
    ''' </summary>
    Public Sub WriteChannel(ByVal location As Byte, ByVal channelSetLocation As Byte, ByVal channelToSet As Integer, ByRef codingBox As SQXBox)
        If location = 81 Then
            codingBox.wrI2C(81, 127, {2})
        End If
        Threading.Thread.Sleep(500)
        Dim toWrite As Byte()
        If Not codingBox.QSFPNotInserted Then
            Threading.Thread.Sleep(2000)
            codingBox.wrI2C(80, 127, {18})
            Threading.Thread.Sleep(500)
            ' A non-negative channel n is written as {0, n}, and a negative n as {255, 256 + n}.
            ' So -1 is {255, 255} and -3 is {255, 253}, which ReadChannel turns back into 253 -
            ' 255 - 1 = -3.
            If channelToSet >= 0 Then
                toWrite = {0, channelToSet}
            Else
                toWrite = {255, 256 + channelToSet}
            End If
            codingBox.wrI2C(location, channelSetLocation, toWrite)
            Threading.Thread.Sleep(200)
            codingBox.wrI2C(80, 127, New Byte(0) {})
        Else
            ' A single byte holds the channel. Channel 12 ends up as 00 at channelSetLocation and
            ' 0C at the next register, which reads back as 000C.
            toWrite = {channelToSet}
            ' New Byte(0) {} is a one-element array holding 0, so this clears the high byte before
            ' the low byte is written; for address 81, page 2 is selected again in between.
            codingBox.wrI2C(location, channelSetLocation, New Byte(0) {})
            Threading.Thread.Sleep(500)
            If location = 81 Then
                codingBox.wrI2C(81, 127, {2})
            End If
            Threading.Thread.Sleep(500)
            codingBox.wrI2C(location, channelSetLocation + 1, toWrite)

        End If

    End Sub

    ''' <summary>
    ''' Builds a short label from a frequency: H or C, then the last digit of the integer part, then
    ''' the first digit of the two-digit fraction. H is used when the hundredths digit is not zero,
    ''' so 191.35 gives H13 and 194.30 gives C43.
    ''' </summary>
    Private Function GetITUChannel(ByVal originalCurrentFrequency As Decimal) As String

        Dim major As Integer = Convert.ToInt32(Math.Truncate(originalCurrentFrequency))
        ' minor is the fraction in hundredths, so only two decimal places count. PadLeft turns
        ' 191.05 into 05, whose first digit is 0, giving H10.
        Dim minor As Integer = Convert.ToInt32((originalCurrentFrequency - major) * 100)
        Dim firstITU As String = major.ToString()(major.ToString().Length() - 1)
        Dim secondITU As String = minor.ToString().PadLeft(2, "0").Substring(0, 1)
        Dim channelPrefix As String = IIf(((minor Mod 10) <> 0), "H", "C")
        Return channelPrefix + firstITU + secondITU

    End Function

    ''' <summary>
    ''' Builds the channel table for the inserted module and updates the main form as it goes. The
    ''' order matters: the range and spacing come first, then the grid built from them, then the
    ''' current channel looked up in that grid, and the thresholds last. startingFrequency,
    ''' endingFrequency and channelList are ByRef, so the caller receives the range used and the new
    ''' dictionary. That dictionary is keyed by channel label and holds wavelength, ituChannel and
    ''' frequency strings.
    ''' </summary>
    Public Sub GenerateGrid(ByRef startingFrequency As Decimal, ByRef endingFrequency As Decimal, ByRef codingBox As SQXBox, ByRef channelList As Dictionary(Of Integer, Dictionary(Of String, String)), ByRef laserOn As Boolean)
        MainForm.btnChangeChannel.Enabled = False
        MainForm.btnChangeChannel.Text = "Initializing..."
        codingBox.waitFor(1000, Nothing)
        gridLoaded = False
        Dim spacingValue As String
        ' Defaults to a step of 0.05, in the same units as the frequencies, with labels counted
        ' from 1; the QSFP branch below can replace both.
        Dim gridSpacing As Double = 0.05
        Dim gridLabel As Integer = 1
        ' SFP modules report their range on address 81 page 2 at 132 and 136, QSFP uses a fixed
        ' 191.35 to 196.1 range, and any other module reads it from address 80 at 60 and 64.
        If Not codingBox.SFPNotInserted Then
            'grid changes per host board type'
            startingFrequency = ReadFreq(81, 132, codingBox)
            endingFrequency = ReadFreq(81, 136, codingBox)
        Else
            If Not codingBox.QSFPNotInserted Then
                startingFrequency = 191.35D
                endingFrequency = 196.1D
            Else
                startingFrequency = ReadFreq(80, 60, codingBox)
                endingFrequency = ReadFreq(80, 64, codingBox)
            End If

        End If
        ' Only SFP reads its spacing here: register 140 on page 2 reading 03E8 selects 0.1, and
        ' anything else keeps 0.05.
        If Not codingBox.SFPNotInserted Then
            codingBox.wrI2C(81, 127, {2})
            codingBox.waitFor(200, Nothing)
            spacingValue = codingBox.rdI2C(81, 140, 2, 1, 1)
            If spacingValue.Equals("03E8") Then
                'change grid spacing to 100ghz'
                gridSpacing = 0.1
            End If
        Else
            If Not codingBox.QSFPNotInserted Then

                MainForm.btn100ghz.Visible = True
                MainForm.btn50ghz.Visible = True

                ' QSFP spacing comes from the upper nibble of page 18 byte 128. A value of 80
                ' (0x50) means 0.1 spacing from 191.4 with labels from -17, and 64 (0x40) means
                ' 0.05 from 191.35 with labels from -35. The active spacing button is shown
                ' disabled and green, the other enabled and red.
                Select Case GetQSFPGridSpacing(codingBox)
                    Case 80
                        gridSpacing = 0.1
                        startingFrequency = 191.4D
                        gridLabel = -17
                        MainForm.btn100ghz.Enabled = False
                        MainForm.btn100ghz.BackColor = Color.Green
                        MainForm.btn50ghz.Enabled = True
                        MainForm.btn50ghz.BackColor = Color.Red
                    Case 64
                        gridSpacing = 0.05
                        startingFrequency = 191.35D
                        gridLabel = -35
                        MainForm.btn50ghz.Enabled = False
                        MainForm.btn50ghz.BackColor = Color.Green
                        MainForm.btn100ghz.Enabled = True
                        MainForm.btn100ghz.BackColor = Color.Red
                    ' Any other value returns before the grid is built, leaving the tune button
                    ' disabled with its Initializing text and gridLoaded False.
                    Case Else
                        MainForm.lblCurrentWavelength.Text = "Not a tuneable"
                        MainForm.lblITUChannel.Text = "Not a tuneable"
                        MainForm.lblFrequency.Text = "Not a tuneable"
                        Return
                End Select

            End If
        End If
        Dim startTime = DateTime.Now
        Dim speedOfLight As Integer = 299792458 'meters per second'
        Dim currentFrequency As Decimal = startingFrequency
        ' Gives the wavelength rounded to two places, so 299792458 / 191.35 / 1000 gives 1566.72.
        Dim currentWavelength As Decimal = Math.Round(((speedOfLight / currentFrequency) / 1000), 2)
        ' The frequency passes through FormatFrequency first, so 194.3 is labelled from 194.30.
        Dim currentITUChannel As String = GetITUChannel(FormatFrequency(currentFrequency.ToString()))

        ' A new dictionary replaces the caller's and the list view is cleared, so each run
        ' rebuilds both from nothing.
        channelList = New Dictionary(Of Integer, Dictionary(Of String, String))


        MainForm.lstvWavelengths.Items.Clear()
        ' The body runs at least once and stops after adding the first frequency at or above
        ' endingFrequency minus 0.01, so a sum landing a hair under the end still ends the loop.
        ' With 0.05 from 191.35 to 196.1, it adds 96 channels labelled -35 to 60; with 0.1 from
        ' 191.4, it adds 48 labelled -17 to 30.
        Do
            Dim item As ListViewItem = New ListViewItem(gridLabel)
            item.SubItems.Add(currentITUChannel)
            item.SubItems.Add(currentWavelength)
            item.SubItems.Add(FormatFrequency(currentFrequency.ToString()))
            MainForm.lstvWavelengths.Items.Add(item)

            Dim channelToAdd As New Dictionary(Of String, String)
            channelToAdd.Add("wavelength", currentWavelength.ToString())
            channelToAdd.Add("ituChannel", currentITUChannel)
            channelToAdd.Add("frequency", FormatFrequency(currentFrequency.ToString()))

            ' Dictionary.Add throws on a repeated key; gridLabel only increases, so each key is
            ' new.
            channelList.Add(gridLabel, channelToAdd)
            currentFrequency = currentFrequency + gridSpacing
            currentWavelength = Math.Round(((speedOfLight / currentFrequency) / 1000), 2)
            gridLabel = gridLabel + 1
            currentITUChannel = GetITUChannel(FormatFrequency(currentFrequency.ToString()))
        Loop While Not currentFrequency - gridSpacing >= endingFrequency - 0.01


        ' The channel register depends on the module: address 81 at 144 for SFP, address 80 at 136
        ' for QSFP, and otherwise address 80 at 112. channelMayBeNegative is set only for QSFP,
        ' whose channels can be zero or negative.
        Dim currentChannel
        Dim channelMayBeNegative = False
        If Not codingBox.SFPNotInserted Then
            currentChannel = ReadChannel(81, 144, codingBox)
        ElseIf Not codingBox.QSFPNotInserted Then
            currentChannel = ReadChannel(80, 136, codingBox)
            channelMayBeNegative = True
        Else
            currentChannel = ReadChannel(80, 112, codingBox)
        End If

        Dim counter As Integer = 0
        ' The laser is switched on while the channel is read and switched off afterwards, which
        ' leaves the laser button showing Laser Off.
        TurnLaserOn(codingBox, laserOn)
        ' Re-reads once a second, at most 15 times, while the channel is not one of the grid's
        ' labels or, for non-QSFP, not positive. A QSFP reading out of range is re-read once and
        ' the loop then exits.
        While (Not channelList.ContainsKey(currentChannel) OrElse (currentChannel <= 0 AndAlso Not channelMayBeNegative)) AndAlso counter < 15
            If Not codingBox.SFPNotInserted Then
                currentChannel = ReadChannel(81, 144, codingBox)
            ElseIf Not codingBox.QSFPNotInserted Then
                currentChannel = ReadChannel(80, 136, codingBox)
                codingBox.waitFor(1000, Nothing)
                Exit While
            Else
                currentChannel = ReadChannel(80, 112, codingBox)
            End If
            codingBox.waitFor(1000, Nothing)
            counter = counter + 1
        End While
        TurnLaserOff(codingBox, laserOn)
        ' For QSFP, the lower-bound test is waived and the channel need only be one of the grid's
        ' labels; an SFP channel of 0 shows Not a valid channel.
        If (currentChannel >= 1 OrElse channelMayBeNegative) And channelList.ContainsKey(currentChannel) Then
            MainForm.lblCurrentWavelength.Text = channelList(currentChannel).Item("wavelength")
            MainForm.lblITUChannel.Text = channelList(currentChannel).Item("ituChannel")
            MainForm.lblFrequency.Text = channelList(currentChannel).Item("frequency")
        Else
            MainForm.lblCurrentWavelength.Text = "Not a valid channel"
        End If
        MainForm.lstvWavelengths.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        MainForm.lstvWavelengths.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
        ' Column 0 holds the grid label and is hidden by setting its width to 0 after both
        ' auto-resizes.
        MainForm.lstvWavelengths.Columns.Item(0).Width = 0
        If Not codingBox.SFPNotInserted Then
            MainForm.lblPartNumber.Text = TuningLogic.HexToASCII(GetPartNumber(codingBox))
            MainForm.lblSerialNumber.Text = TuningLogic.HexToASCII(GetSerialNumber(codingBox))
        Else
            If Not codingBox.QSFPNotInserted Then
                MainForm.lblPartNumber.Text = TuningLogic.HexToASCII(GetPartNumber(codingBox, 128))
                MainForm.lblSerialNumber.Text = TuningLogic.HexToASCII(GetSerialNumber(codingBox, 128))
            Else
                MainForm.lblPartNumber.Text = TuningLogic.HexToASCII(GetPartNumber(codingBox, 128))
                MainForm.lblSerialNumber.Text = TuningLogic.HexToASCII(GetSerialNumber(codingBox, 128))
            End If

        End If
        'GATHER THRESHOLD VALUES, shared across tabs'
        txThresholdValues = GetTXThresholdValues(codingBox)
        rxThresholdValues = GetRXThresholdValues(codingBox)
        tempThresholdValues = GetTemperatureThresholdValues(codingBox)
        currentThresholdValues = GetCurrentThresholdValues(codingBox)
        voltageThresholdValues = GetVoltageThresholdValues(codingBox)

        ' Indexes 0 to 3 of each threshold list are shown as high alarm, low alarm, high warning
        ' and low warning.
        MainForm.lblTxHighAlarm.Text = txThresholdValues(0)
        MainForm.lblTxLowAlarm.Text = txThresholdValues(1)
        MainForm.lblTxHighWarning.Text = txThresholdValues(2)
        MainForm.lblTxLowWarning.Text = txThresholdValues(3)
        MainForm.lblRxHighAlarm.Text = rxThresholdValues(0)
        MainForm.lblRxLowAlarm.Text = rxThresholdValues(1)
        MainForm.lblRxHighWarning.Text = rxThresholdValues(2)
        MainForm.lblRxLowWarning.Text = rxThresholdValues(3)
        gridLoaded = True

        ' A VB lambda cannot use a ByRef parameter, so codingBox is copied into a local for the
        ' ModuleRemoved exit check.
        Dim exitCheckBox As SQXBox = codingBox
        Dim endTime = DateTime.Now
        Dim timeToWait As Integer = 20000
        ' Pads the routine out to 20 seconds by subtracting the elapsed whole seconds times 1000,
        ' so after 7.6 seconds it waits 13000 ms more. The wait ends early once ModuleRemoved
        ' returns True.
        timeToWait = timeToWait - ((endTime - startTime).Seconds * 1000)
        codingBox.waitForWithExitClause(timeToWait, Function() ModuleRemoved(exitCheckBox), 0)
        ' The tune button is re-enabled only here, after the wait.
        MainForm.btnChangeChannel.Enabled = True
        MainForm.btnChangeChannel.Text = "Tune"

    End Sub

    ''' <summary>
    ''' Pads a frequency string to six characters, so 194.3 becomes 194.30, and a bare 194 first
    ''' gets a dot and then becomes 194.00. Strings six or more characters long, such as 191.35,
    ''' pass through unchanged.
    ''' </summary>
    Public Function FormatFrequency(ByVal currentFrequency As String)
        'format frequency as 191.35 or 194.3
        If currentFrequency.Length() = 3 Then
            currentFrequency = currentFrequency + "."
        End If

        Return currentFrequency.PadRight(6, "0")
    End Function

    ''' <summary>
    ''' Converts a string of binary digits to its value, walking from the last character with i as
    ''' the bit position, so 101 gives 4 + 1 = 5. Any nonzero digit counts as a set bit, and an
    ''' empty string gives 0.
    ''' </summary>
    Public Function BinToDec(ByVal Bin As String)

        ' Returns the decimal number converted from the binary number
        BinToDec = 0

        Dim position As Integer
        Dim i As Integer, digit As Integer

        position = Len(Bin)

        For i = 1 To position
            digit = Val(Mid(Bin, position, 1))
            position = position - 1

            If digit <> "0" Then
                BinToDec = BinToDec + 2 ^ (i - 1)
            End If
        Next

    End Function
    ''' <summary>
    ''' Turns each pair of hex digits into one character, so 4142 gives AB; an odd trailing digit is
    ''' ignored because the loop's last start index is two before the end.
    ''' </summary>
    Public Shared Function HexToASCII(hex As String) As String
        Dim res = New StringBuilder(hex.Length \ 2)

        For i = 0 To hex.Length - 2 Step 2

            res.Append(Chr(Convert.ToByte(hex.Substring(i, 2), 16)))

        Next

        Return res.ToString()
    End Function


    ''' <summary>
    ''' Decides from the caller's laserOn flag rather than from the module, so the flag must match
    ''' the hardware; the called routine updates it through ByRef.
    ''' </summary>
    Public Sub ToggleLaser(ByRef codingBox As SQXBox, ByRef laserOn As Boolean)
        If laserOn Then
            TurnLaserOff(codingBox, laserOn)
        Else
            TurnLaserOn(codingBox, laserOn)
        End If
    End Sub

    ''' <summary>
    ''' Sets one bit on the device at address 0x38: it reads register 0, ORs in 0x20 for SFP or a
    ''' Post23Board and 0x40 otherwise, and writes the result to register 1. The other bits read
    ''' from register 0 are carried over.
    ''' </summary>
    Public Sub TurnTxBitOn(ByRef codingBox As SQXBox, ByRef laserOn As Boolean)
        Dim currentReadValue As String
        Dim currentWriteValue As Object
        Dim writeValue As Object

        If Not codingBox.SFPNotInserted Or codingBox.Post23Board Then
            writeValue = &H20
        Else
            writeValue = &H40
        End If
        currentReadValue = codingBox.rdI2C(&H38, 0, 1, 1, 1)
        ' For example, register 0 reading 05 with mask 0x20 writes 0x25.
        currentWriteValue = Convert.ToByte(currentReadValue, 16) Or writeValue
        codingBox.wrI2C(&H38, 1, {CByte(currentWriteValue)})
    End Sub

    ''' <summary>
    ''' For QSFP, writes 8 to register 0x5D on address 80 and then has the box turn low-power mode
    ''' off; other modules go through the 0x38 bit. On an SFP-only board the sense is reversed, so
    ''' switching on clears the bit with TurnTxBitOff. Every branch shows a green Laser On button
    ''' and sets laserOn True.
    ''' </summary>
    Public Sub TurnLaserOn(ByRef codingBox As SQXBox, ByRef laserOn As Boolean)
        If Not codingBox.QSFPNotInserted Then
            codingBox.wrI2C(80, &H5D, {&H8})
            MainForm.btnLaser.BackColor = System.Drawing.Color.Green
            MainForm.btnLaser.Text = "Laser On"
            codingBox.waitFor(100, Nothing)
            codingBox.TurnLPMODEOff(False)
            laserOn = True
        Else
            If (Not codingBox.SFPOnlyBoard) Then
                TurnTxBitOn(codingBox, laserOn)
                MainForm.btnLaser.BackColor = System.Drawing.Color.Green
                MainForm.btnLaser.Text = "Laser On"
                laserOn = True
            Else
                TurnTxBitOff(codingBox, laserOn)
                MainForm.btnLaser.BackColor = System.Drawing.Color.Green
                MainForm.btnLaser.Text = "Laser On"
                laserOn = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Mirrors TurnLaserOn: QSFP enters low-power mode, then gets a single 0 written to 0x5D. Other
    ''' modules clear the 0x38 bit, or set it on an SFP-only board. Every branch turns the button
    ''' red and sets laserOn False.
    ''' </summary>
    Public Sub TurnLaserOff(ByRef codingBox As SQXBox, ByRef laserOn As Boolean)
        If Not codingBox.QSFPNotInserted Then
            codingBox.TurnLPModeOn(True)
            codingBox.waitFor(100, Nothing)
            codingBox.wrI2C(80, &H5D, New Byte(0) {})
            MainForm.btnLaser.BackColor = System.Drawing.Color.Red
            MainForm.btnLaser.Text = "Laser Off"
            codingBox.waitFor(100, Nothing)
            laserOn = False
        Else
            If (Not codingBox.SFPOnlyBoard) Then
                TurnTxBitOff(codingBox, laserOn)
                MainForm.btnLaser.BackColor = System.Drawing.Color.Red
                MainForm.btnLaser.Text = "Laser Off"
                laserOn = False
            Else
                TurnTxBitOn(codingBox, laserOn)
                MainForm.btnLaser.BackColor = System.Drawing.Color.Red
                MainForm.btnLaser.Text = "Laser Off"
                laserOn = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Clears bits with an AND mask applied to register 0 and written to register 1. 0x9F clears
    ''' both 0x20 and 0x40 when neither SFP nor XFP is present, 0xDF clears only 0x20 for SFP or a
    ''' Post23Board, and 0xBF clears only 0x40 otherwise. For example, 0x65 AND 0xDF gives 0x45.
    ''' </summary>
    Public Sub TurnTxBitOff(ByRef codingBox As SQXBox, ByRef laserOn As Boolean)
        Dim currentReadValue As String
        Dim currentWriteValue As Object
        Dim writeValue As Object

        If (codingBox.SFPNotInserted And codingBox.XFPNotInserted) Then
            writeValue = &H9F
        ElseIf (Not codingBox.SFPNotInserted Or codingBox.Post23Board) Then
            writeValue = &HDF
        Else
            writeValue = &HBF
        End If

        currentReadValue = codingBox.rdI2C(&H38, 0, 1, 1, 1)
        currentWriteValue = Convert.ToByte(currentReadValue, 16) And writeValue
        codingBox.wrI2C(&H38, 1, {CByte(currentWriteValue)})
    End Sub

    ''' <summary>
    ''' Like ToggleLaser, this relies on the caller's powerOn flag to choose the direction.
    ''' </summary>
    Public Sub TogglePower(ByRef codingBox As SQXBox, ByRef powerOn As Boolean)
        If powerOn Then
            TurnPowerOff(codingBox, powerOn)
        Else
            TurnPowerOn(codingBox, powerOn)
        End If
    End Sub

    ''' <summary>
    ''' Sets bit 0 of the 0x38 control value, reading register 0 and writing register 1 as the TX
    ''' bit routines do, so 0x24 becomes 0x25.
    ''' </summary>
    Public Sub TurnPowerOn(ByRef codingBox As SQXBox, ByRef powerOn As Boolean)
        'control registers'
        Dim currentValue As String = codingBox.rdI2C(&H38, 0, 1, 1, 1)
        Dim power As Integer = &H1
        Dim newValue As Integer = Convert.ToByte(currentValue, 16) Or power

        codingBox.wrI2C(&H38, 1, {CByte(newValue)})
        powerOn = True
    End Sub


    ''' <summary>
    ''' Clears only bit 0, so 0x25 becomes 0x24.
    ''' </summary>
    Public Sub TurnPowerOff(ByRef codingBox As SQXBox, ByRef powerOn As Boolean)
        'control registers'
        Dim currentValue As String = codingBox.rdI2C(&H38, 0, 1, 1, 1)
        Dim power As Integer = &HFE 'FE is a 254'
        Dim newValue As Integer = Convert.ToByte(currentValue, 16) And power
        codingBox.wrI2C(&H38, 1, {CByte(newValue)})
        powerOn = False
    End Sub

    ''' <summary>
    ''' Waits delay milliseconds before, between and after two toggles, so power ends in the state
    ''' powerOn started from. UpdateQSFPCRC1Checksum passes True, so power goes off first and then
    ''' back on.
    ''' </summary>
    Public Sub PowerCycle(ByRef codingBox As SQXBox, ByRef powerOn As Boolean, delay As Integer)
        codingBox.waitFor(delay, Nothing)
        TogglePower(codingBox, powerOn)
        codingBox.waitFor(delay, Nothing)
        TogglePower(codingBox, powerOn)
        codingBox.waitFor(delay, Nothing)
    End Sub

    ''' <summary>
    ''' Writes a four-byte value at 0x7B, selects page 0 and reads the 128 bytes from 128.
    ''' CommonLogic.GetChecksum computes a checksum from that page with the arguments 0 and 3F, and
    ''' the result is written at 0xBF. A second four-byte value is then written at 0x7B, followed by
    ''' a six-second wait and a power cycle. It returns True whenever it finishes.
    ''' </summary>
    Public Function UpdateQSFPCRC1Checksum(ByRef codingBox As SQXBox) As Boolean
        codingBox.wrI2C(80, &H7B, CommonLogic.HexStringToByteArray("556E6C6B"))
        codingBox.waitFor(200, Nothing)
        codingBox.wrI2C(80, &H7F, CommonLogic.HexStringToByteArray("00"))
        codingBox.waitFor(200, Nothing)
        Dim QSFP1Page0 As String = codingBox.rdI2C(80, 128, 128, 1, 1)
        codingBox.waitFor(200, Nothing)

        Dim checksum = CommonLogic.GetChecksum(QSFP1Page0, "0", "3F")
        codingBox.wrI2C(80, &HBF, CommonLogic.HexStringToByteArray(checksum))
        codingBox.waitFor(200, Nothing)
        codingBox.wrI2C(80, &H7B, CommonLogic.HexStringToByteArray("53617665"))
        codingBox.waitFor(6000, Nothing)

        PowerCycle(codingBox, True, 1000)
        Return True
    End Function


    ''' <summary>
    ''' This is the exit clause of GenerateGrid's final wait; it is True when the SFP, XFP and
    ''' QSFP not-inserted flags are all set.
    ''' </summary>
    Public Function ModuleRemoved(ByRef codingBox As SQXBox) As Boolean
        Return (codingBox.SFPNotInserted And codingBox.XFPNotInserted And codingBox.QSFPNotInserted)
    End Function


    'UNIVERSAL TEMP FUNCTION'
    'location is i2c location'
    Public Function CalculateTemperature(ByRef codingBox As SQXBox, ByVal location As Byte, offsets() As Integer, Optional page As Byte = 0)
        ' Reads each two-byte value as a 16-bit two's-complement number divided by 256 and returns
        ' a List(Of Double) in offsets order. XFP and QSFP first select the given page through
        ' register 127 on address 80.
        If Not codingBox.XFPNotInserted Or Not codingBox.QSFPNotInserted Then
            codingBox.wrI2C(80, &H7F, {page})
        End If
        Dim calculations As New List(Of Double)
        For Each offset As Integer In offsets
            Dim temperatureBits As Integer = Convert.ToInt32(codingBox.rdI2C(location, offset, 2, 1, 1), 16)
            Dim temperatureString As String = Convert.ToString(temperatureBits, 2).PadLeft(16, "0")
            Dim toDivide As Double


            ' A leading 1 marks a negative value: the bits are inverted by swapping characters
            ' through 2, then one is added and the sign flipped. 0xFF00 inverts to 0x00FF, and 255
            ' + 1 = 256 gives -256 / 256 = -1.0; 0x1980 is 6528 / 256 = 25.5.
            Select Case temperatureString.ElementAt(0)

                Case "1"c


                    temperatureString = temperatureString.Replace("0", "2").Replace("1", "0").Replace("2", "1")
                    toDivide = -(BinToDec(temperatureString) + 1)

                Case "0"c

                    toDivide = BinToDec(temperatureString)

            End Select
            toDivide = toDivide / 256
            calculations.Add(toDivide)
        Next
        Return calculations
    End Function


    ''' <summary>
    ''' Picks the address and offset for SFP, then XFP, then QSFP, in that order of precedence; with
    ''' none present, it returns a one-element list holding 88.88 without reading the module.
    ''' </summary>
    Public Function GetTemperatureValue(ByRef codingBox As SQXBox)
        Dim location As Byte
        Dim offsets As Integer()
        If Not codingBox.SFPNotInserted Then
            location = &H51
            offsets = {&H60}
        ElseIf Not codingBox.XFPNotInserted Then
            location = &H50
            offsets = {&H60}
        ElseIf Not codingBox.QSFPNotInserted Then
            location = &H50
            offsets = {&H16}
        Else
            Dim values As New List(Of Double)
            values.Add(88.88)
            Return values
        End If

        Return CalculateTemperature(codingBox, location, offsets)
    End Function

    ''' <summary>
    ''' Uses the same selection as GetTemperatureValue, applied to the voltage register.
    ''' </summary>
    Public Function GetVoltageValue(ByRef codingBox As SQXBox)
        Dim location As Byte
        Dim offsets As Integer()
        If Not codingBox.SFPNotInserted Then
            location = &H51
            offsets = {&H62}
        ElseIf Not codingBox.XFPNotInserted Then
            location = &H50
            offsets = {&H6A}
        ElseIf Not codingBox.QSFPNotInserted Then
            location = &H50
            offsets = {&H1A}
        Else
            Dim values As New List(Of Double)
            values.Add(88.88)
            Return values
        End If

        Return CalculateVoltage(codingBox, location, offsets)
    End Function

    ''' <summary>
    ''' Each raw count is 1/10000 volt, so 33000 gives 3.3.
    ''' </summary>
    Public Function CalculateVoltage(ByRef codingBox As SQXBox, ByVal location As Byte, offsets() As Integer, Optional page As Byte = 0)
        If Not codingBox.XFPNotInserted Or Not codingBox.QSFPNotInserted Then
            codingBox.wrI2C(80, &H7F, {page})
        End If
        Dim calculations As New List(Of Double)
        For Each offset As Integer In offsets
            Dim voltageBits As Integer = Convert.ToInt32(codingBox.rdI2C(location, offset, 2, 1, 1), 16)
            Dim volts As Double = voltageBits / 10000
            calculations.Add(volts)
        Next
        Return calculations
    End Function

    ''' <summary>
    ''' QSFP has four offsets, so its list has four entries where the others have one.
    ''' </summary>
    Public Function GetCurrentValue(ByRef codingBox As SQXBox)
        Dim location As Byte
        Dim offsets As Integer()
        If Not codingBox.SFPNotInserted Then
            location = &H51
            offsets = {&H64}
        ElseIf Not codingBox.XFPNotInserted Then
            location = &H50
            offsets = {&H64}
        ElseIf Not codingBox.QSFPNotInserted Then
            location = &H50
            offsets = {&H2A, &H2C, &H2E, &H30}
        Else
            Dim values As New List(Of Double)
            values.Add(88.88)
            Return values
        End If

        Return CalculateCurrent(codingBox, location, offsets)
    End Function

    ''' <summary>
    ''' Each raw count is 2 microamps, and the milliamp value is floored to two decimals, so 3001
    ''' gives 6.002 mA, stored as 6. For page 17, it also writes a single 0 to register 0x7E.
    ''' </summary>
    Public Function CalculateCurrent(ByRef codingBox As SQXBox, ByVal location As Byte, offsets() As Integer, Optional page As Byte = 0)
        If Not codingBox.XFPNotInserted Or Not codingBox.QSFPNotInserted Then
            codingBox.wrI2C(80, &H7F, {page})
        End If
        If page = 17 Then
            codingBox.wrI2C(80, &H7E, New Byte(0) {})
        End If
        Dim calculations As New List(Of Double)
        For Each offset As Integer In offsets
            Dim currentBits As Integer = Convert.ToInt32(codingBox.rdI2C(location, offset, 2, 1, 1), 16)

            Dim microamps As Double = currentBits * 2
            Dim milliamps As Double = microamps / 1000
            calculations.Add(Math.Floor(milliamps * 100) / 100)
        Next
        Return calculations
    End Function


    ''' <summary>
    ''' Reads four threshold registers per module type; QSFP reads its four from page 3 and returns
    ''' at once, while the other types fall through to the page-0 call.
    ''' </summary>
    Public Function GetTemperatureThresholdValues(ByRef codingBox As SQXBox)
        Dim location As Byte
        Dim offsets As Integer()
        If Not codingBox.SFPNotInserted Then
            location = &H51
            offsets = {&H0, &H2, &H4, &H6}
        ElseIf Not codingBox.XFPNotInserted Then
            location = &H50
            offsets = {&H2, &H4, &H6, &H8}
        ElseIf Not codingBox.QSFPNotInserted Then
            location = &H50
            offsets = {&H80, &H82, &H84, &H86}
            Return CalculateTemperature(codingBox, location, offsets, 3)
        Else
            Dim values As New List(Of Double)
            values.Add(88.88)
            Return values
        End If
        Return CalculateTemperature(codingBox, location, offsets)
    End Function

    ''' <summary>
    ''' Follows the threshold pattern for voltage, with QSFP limits on page 3.
    ''' </summary>
    Public Function GetVoltageThresholdValues(ByRef codingBox As SQXBox)
        Dim location As Byte
        Dim offsets As Integer()
        If Not codingBox.SFPNotInserted Then
            location = &H51
            offsets = {&H8, &HA, &HC, &HE}
        ElseIf Not codingBox.XFPNotInserted Then
            location = &H50
            offsets = {&H2A, &H2C, &H2E, &H30}
        ElseIf Not codingBox.QSFPNotInserted Then
            location = &H50
            offsets = {&H90, &H92, &H94, &H96}
            Return CalculateVoltage(codingBox, location, offsets, 3)
        Else
            Dim values As New List(Of Double)
            values.Add(88.88)
            Return values
        End If
        Return CalculateVoltage(codingBox, location, offsets)
    End Function

    ''' <summary>
    ''' Follows the threshold pattern for current, with QSFP limits on page 3 at 0xB8 to 0xBE.
    ''' </summary>
    Public Function GetCurrentThresholdValues(ByRef codingBox As SQXBox)
        Dim location As Byte
        Dim offsets As Integer()
        If Not codingBox.SFPNotInserted Then
            location = &H51
            offsets = {&H10, &H12, &H14, &H16}
        ElseIf Not codingBox.XFPNotInserted Then
            location = &H50
            offsets = {&H12, &H14, &H16, &H18}
        ElseIf Not codingBox.QSFPNotInserted Then
            location = &H50
            offsets = {&HB8, &HBA, &HBC, &HBE}
            Return CalculateCurrent(codingBox, location, offsets, 3)
        Else
            Dim values As New List(Of Double)
            values.Add(88.88)
            Return values
        End If

        Return CalculateCurrent(codingBox, location, offsets)
    End Function

    ''' <summary>
    ''' Reads live transmit power: one offset for SFP and XFP, and four for QSFP.
    ''' </summary>
    Public Function GetTXValue(ByRef codingBox As SQXBox)
        Dim location As Byte
        Dim offsets As Integer()
        If Not codingBox.SFPNotInserted Then
            location = &H51
            offsets = {&H66}
        ElseIf Not codingBox.XFPNotInserted Then
            location = &H50
            offsets = {&H66}
        ElseIf Not codingBox.QSFPNotInserted Then
            location = &H50
            offsets = {&H32, &H34, &H36, &H38}
        Else
            Dim values As New List(Of Double)
            values.Add(88.88)
            Return values
        End If

        Return CalculateTXValue(codingBox, location, offsets)
    End Function

    ''' <summary>
    ''' Returns four TX power thresholds per module type, with QSFP on page 3.
    ''' </summary>
    Public Function GetTXThresholdValues(ByRef codingBox As SQXBox)
        Dim location As Byte
        Dim offsets As Integer()
        If Not codingBox.SFPNotInserted Then
            location = &H51
            offsets = {&H18, &H1A, &H1C, &H1E}
        ElseIf Not codingBox.XFPNotInserted Then
            location = &H50
            offsets = {&H1A, &H1C, &H1E, &H20}
        ElseIf Not codingBox.QSFPNotInserted Then
            location = &H50
            offsets = {&HC0, &HC2, &HC4, &HC6}
            Return CalculateTXValue(codingBox, location, offsets, 3)
        Else
            Dim values As New List(Of Double)
            values.Add(88.88)
            Return values
        End If

        Return CalculateTXValue(codingBox, location, offsets)
    End Function

    ''' <summary>
    ''' Converts raw power counts to dBm. adc = raw * constant + slope, which with constant 1 and
    ''' slope 0 is the raw value, and each count is 0.1 microwatt. 10000 counts give 1000 uW = 1 mW
    ''' = 0 dBm, and 5000 gives -3.0103, floored to -3.02.
    ''' </summary>
    Public Function CalculateTXValue(ByRef codingBox As SQXBox, ByVal location As Byte, offsets() As Integer, Optional page As Byte = 0)
        If Not codingBox.XFPNotInserted Or Not codingBox.QSFPNotInserted Then
            codingBox.wrI2C(80, &H7F, {page})
        End If
        Dim constant As Double = 1

        Dim slope As Double = 0
        Dim toReturn As New List(Of Double)
        For Each offset As Integer In offsets
            Dim measuredPowerBits As Double = Convert.ToInt32(codingBox.rdI2C(location, offset, 2, 1, 1), 16)
            Dim adc = (measuredPowerBits * constant) + slope
            Dim uW = adc * 0.1
            Dim milliwatts = uW / 1000
            Dim dbm As Double = 10 * Math.Log10(milliwatts)
            ' A raw 0 gives Log10(0) = negative infinity, which is replaced with 99.99 before the
            ' two-decimal floor.
            If Double.IsInfinity(dbm) Then
                dbm = 99.99
            End If

            toReturn.Add(Math.Floor(dbm * 100) / 100)
        Next

        Return toReturn
    End Function

    ''' <summary>
    ''' Has the same layout as GetTXValue, but at 0x68 for SFP and XFP and at 0x22 to 0x28 for QSFP.
    ''' </summary>
    Public Function GetRXValue(ByRef codingBox As SQXBox)
        Dim location As Byte
        Dim offsets As Integer()
        If Not codingBox.SFPNotInserted Then
            location = &H51
            offsets = {&H68}
        ElseIf Not codingBox.XFPNotInserted Then
            location = &H50
            offsets = {&H68}
        ElseIf Not codingBox.QSFPNotInserted Then
            location = &H50
            offsets = {&H22, &H24, &H26, &H28}
        Else
            Dim values As New List(Of Double)
            values.Add(88.88)
            Return values
        End If

        Return CalculateRXValue(codingBox, location, offsets)
    End Function

    ''' <summary>
    ''' Returns four RX power thresholds per module type, with QSFP on page 3.
    ''' </summary>
    Public Function GetRXThresholdValues(ByRef codingBox As SQXBox)
        Dim location As Byte
        Dim offsets As Integer()
        If Not codingBox.SFPNotInserted Then
            location = &H51
            offsets = {&H20, &H22, &H24, &H26}
        ElseIf Not codingBox.XFPNotInserted Then
            location = &H50
            offsets = {&H22, &H24, &H26, &H28}
        ElseIf Not codingBox.QSFPNotInserted Then
            location = &H50
            offsets = {&HB0, &HB2, &HB4, &HB6}
            Return CalculateRXValue(codingBox, location, offsets, 3)
        Else
            Dim values As New List(Of Double)
            values.Add(88.88)
            Return values
        End If

        Return CalculateRXValue(codingBox, location, offsets)
    End Function

    ''' <summary>
    ''' Applies a fourth-order polynomial to each raw count before the same per-count and dBm
    ''' conversion as CalculateTXValue. Only slope is nonzero, at 1, so adc equals the raw count.
    ''' </summary>
    Public Function CalculateRXValue(ByRef codingBox As SQXBox, ByVal location As Byte, offsets() As Integer, Optional page As Byte = 0)
        If Not codingBox.XFPNotInserted Or Not codingBox.QSFPNotInserted Then
            codingBox.wrI2C(80, &H7F, {page})
        End If
        Dim constant As Double = 0
        Dim slope As Double = 1
        Dim Fourth As Double = 0
        Dim third As Double = 0
        Dim square As Double = 0
        Dim toReturn As New List(Of Double)
        For Each offset As Integer In offsets
            Dim measuredPowerBits As Double = Convert.ToInt32(codingBox.rdI2C(location, offset, 2, 1, 1), 16)
            Dim adc = (Fourth * Math.Pow(measuredPowerBits, 4)) + (third * Math.Pow(measuredPowerBits, 3)) + (square * Math.Pow(measuredPowerBits, 2)) + (slope * Math.Pow(measuredPowerBits, 1)) + constant

            Dim uW = adc * 0.1
            Dim milliwatts = uW / 1000
            Dim dbm As Double = 10 * Math.Log10(milliwatts)
            If Double.IsInfinity(dbm) Then
                dbm = 99.99
            End If

            toReturn.Add(Math.Floor(dbm * 100) / 100)
        Next

        Return toReturn
    End Function

    ''' <summary>
    ''' Selects page 18 on address 80, reads byte 128 and keeps its upper nibble, which GenerateGrid
    ''' expects to be 0x50 or 0x40; page 18 remains selected afterwards.
    ''' </summary>
    Public Function GetQSFPGridSpacing(ByRef codingBox As SQXBox)
        codingBox.wrI2C(80, 127, {18}) 'address, location to set for loading, bank, page'
        codingBox.waitFor(200, Nothing)
        Dim currentControlRegisters = codingBox.rdI2C(80, 128, 1, 1, 1)
        Dim gridSpacing = Convert.ToByte(currentControlRegisters, 16) And &HF0 'mask will turn off unused bits'
        Return gridSpacing
    End Function

    ''' <summary>
    ''' Writes the spacing nibble into page 18 byte 128 while keeping the lower nibble: fifty True
    ''' puts 0x40 there and False puts 0x50. A byte of 0x5A with fifty True becomes 0x4A.
    ''' </summary>
    Public Function SetQSFPGridSpacing(ByRef codingBox As SQXBox, ByVal fifty As Boolean) 'fifty is false for 100, true for 50'
        codingBox.wrI2C(80, 127, {18}) 'address, location to set for loading, bank, page'
        codingBox.waitFor(200, Nothing)
        Dim currentControlRegisters = Convert.ToByte(codingBox.rdI2C(80, 128, 1, 1, 1), 16) And &HF 'mask will turn off unused bits'
        Dim hundredGhz = &H50 '100Ghz spacing'
        Dim fiftyGhz = &H40
        Dim newCurrentValue = 0
        If fifty Then
            newCurrentValue = fiftyGhz
        Else
            newCurrentValue = hundredGhz
        End If

        Dim gridSpacing = currentControlRegisters Or newCurrentValue
        codingBox.wrI2C(80, 128, {gridSpacing}) 'address, location to set for loading, bank, page'
        codingBox.waitFor(200, Nothing)
        ' Zeroes the two bytes at 0x88, the pair ReadChannel decodes for QSFP, which then reads
        ' the channel as 0.
        codingBox.wrI2C(80, &H88, {0, 0}) 'address, location to set for loading, bank, page'
        codingBox.waitFor(1000, Nothing)
        Return True
    End Function

End Class
