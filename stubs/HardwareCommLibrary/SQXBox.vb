' Stand-in for the SQXBox, an I2C programmer box, and for its maker's HardwareCommLibrary, which
' can't be had here. It holds only what TuningLogic calls and simulates what that code talks to:
' a module's memory at addresses 80 and 81, each with a lower 128 bytes and upper 128 bytes paged
' by the page number written to its register 127, and the box's control port at 0x38, where
' register 0 reads back what was last written to register 1. The inserted module, the board flags
' and the module's starting bytes come from the module image file named by the environment
' variable SQXBOX_IMAGE (format in the README); with no image no module is inserted and module
' reads give FF, as an empty bus does.
Public Class SQXBox
    Private Const ControlPort As Integer = &H38
    Private ReadOnly memory As New Dictionary(Of Integer, Byte)
    Private moduleType As String = "NONE"
    Private controlValue As Byte = 0

    Public ReadOnly Property Post23Board As Boolean
    Public ReadOnly Property SFPOnlyBoard As Boolean

    Public Sub New()
        Dim image As String = Environment.GetEnvironmentVariable("SQXBOX_IMAGE")
        If String.IsNullOrEmpty(image) Then Return
        For Each line As String In File.ReadAllLines(image)
            Dim words As String() = line.Split("#"c)(0).Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If words.Length = 0 Then Continue For
            Select Case words(0).ToLowerInvariant()
                Case "module"
                    moduleType = words(1).ToUpperInvariant()
                Case "post23board"
                    _Post23Board = Boolean.Parse(words(1))
                Case "sfponlyboard"
                    _SFPOnlyBoard = Boolean.Parse(words(1))
                Case Else
                    Dim address As Integer = Convert.ToInt32(words(0), 16)
                    Dim page As Integer = Convert.ToInt32(words(1), 16)
                    Dim offset As Integer = Convert.ToInt32(words(2), 16)
                    Dim bytes As String = String.Concat(words.Skip(3))
                    For i As Integer = 0 To bytes.Length \ 2 - 1
                        memory(Key(address, page, offset + i)) = Convert.ToByte(bytes.Substring(i * 2, 2), 16)
                    Next
            End Select
        Next
    End Sub

    Public ReadOnly Property SFPNotInserted As Boolean
        Get
            Return moduleType <> "SFP"
        End Get
    End Property

    Public ReadOnly Property XFPNotInserted As Boolean
        Get
            Return moduleType <> "XFP"
        End Get
    End Property

    Public ReadOnly Property QSFPNotInserted As Boolean
        Get
            Return moduleType <> "QSFP"
        End Get
    End Property

    ' Bytes below 128 are the same on every page; the page register itself is lower byte 127.
    Private Function Key(ByVal address As Integer, ByVal page As Integer, ByVal offset As Integer) As Integer
        Return (address << 16) Or (If(offset < 128, 0, page) << 8) Or offset
    End Function

    Private Function CurrentPage(ByVal address As Integer) As Integer
        Dim page As Byte = 0
        memory.TryGetValue(Key(address, 0, 127), page)
        Return page
    End Function

    Public Sub wrI2C(ByVal address As Integer, ByVal register As Integer, ByVal bytes As Byte())
        If address = ControlPort Then
            If register = 1 Then controlValue = bytes(0)
            Return
        End If
        If moduleType = "NONE" Then Return
        For i As Integer = 0 To bytes.Length - 1
            memory(Key(address, CurrentPage(address), register + i)) = bytes(i)
        Next
    End Sub

    Public Function rdI2C(ByVal address As Integer, ByVal offset As Integer, ByVal length As Integer, ByVal bank As Integer, ByVal mode As Integer) As String
        If address = ControlPort Then Return controlValue.ToString("X2")
        Dim hex As New Text.StringBuilder
        For i As Integer = 0 To length - 1
            Dim value As Byte = 0
            If moduleType = "NONE" OrElse Not memory.TryGetValue(Key(address, CurrentPage(address), offset + i), value) Then
                value = If(moduleType = "NONE", CByte(&HFF), CByte(0))
            End If
            hex.Append(value.ToString("X2"))
        Next
        Return hex.ToString()
    End Function

    Public Sub waitFor(ByVal milliseconds As Integer, ByVal unused As Object)
        waitForWithExitClause(milliseconds, Function() False, 0)
    End Sub

    ' Waits, keeping the window responsive, and ends early once exitClause returns True.
    Public Sub waitForWithExitClause(ByVal milliseconds As Integer, ByVal exitClause As Func(Of Boolean), ByVal unused As Integer)
        Dim ends As DateTime = DateTime.Now.AddMilliseconds(milliseconds)
        While DateTime.Now < ends AndAlso Not exitClause()
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    ' The simulated module has no low-power mode that any read shows, so these only take the call.
    Public Sub TurnLPMODEOff(ByVal unused As Boolean)
    End Sub

    Public Sub TurnLPModeOn(ByVal unused As Boolean)
    End Sub
End Class
