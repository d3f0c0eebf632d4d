' Puts a stand-in box with a shipped module image into the main form's default instance, the form
' that TuningLogic writes to.
Friend Module Bench
    Function Insert(ByVal image As String, ParamArray ByVal extraLines As String()) As MainForm
        Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", image & ".txt")
        If extraLines.Length > 0 Then
            Dim copy As String = IO.Path.GetTempFileName()
            File.WriteAllLines(copy, File.ReadAllLines(path).Concat(extraLines))
            path = copy
        End If
        Environment.SetEnvironmentVariable("SQXBOX_IMAGE", path)
        Dim form As MainForm = Global.SolreTro.My.MyProject.Forms.MainForm
        form.codingBox = New SQXBox
        form.laserOn = False
        ' The list of a shown window has a handle, without which it keeps no selection.
        Dim listHandle As IntPtr = form.lstvWavelengths.Handle
        Return form
    End Function

    Function Row(ByVal form As MainForm, ByVal gridLabel As Integer) As ListViewItem
        Return form.lstvWavelengths.Items.Cast(Of ListViewItem)().First(Function(item) item.Text = gridLabel.ToString())
    End Function
End Module
