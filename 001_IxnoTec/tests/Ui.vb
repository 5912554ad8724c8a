Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives Form2 as a user would. The Desktop is a temporary folder of the tests' own.
''' </summary>
Friend Module Ui
    Public ReadOnly Desktop As String = MakeDesktop()

    Private Function MakeDesktop() As String
        Dim config As String = NewFolder()
        Dim folder As String = Directory.CreateDirectory(Path.Combine(config, "Desktop")).FullName
        File.WriteAllText(Path.Combine(config, "user-dirs.dirs"), "XDG_DESKTOP_DIR=""" & folder & """" & vbLf)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", config)
        Return folder
    End Function

    Public Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "ixno-" & Guid.NewGuid().ToString("N"))).FullName
    End Function

    Public ReadOnly Property ShiftJis As Encoding
        Get
            Return Encoding.GetEncoding("shift_jis")
        End Get
    End Property

    Public Function Find(Of T As Control)(parent As Control, name As String) As T
        Return CType(parent.Controls.Find(name, True).Single(), T)
    End Function

    Public Sub Click(parent As Control, name As String)
        Find(Of Button)(parent, name).PerformClick()
    End Sub

    ''' <summary>A handler that records a message box's text and answers it.</summary>
    Public Function Answer(said As List(Of String), reply As DialogResult) As Action(Of Form)
        Return Sub(box)
                   said.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                   box.DialogResult = reply
               End Sub
    End Function

    ''' <summary>A handler that types a path into the open-file dialog and opens it.</summary>
    Public Function Pick(fileName As String) As Action(Of Form)
        Return Sub(dialog)
                   dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                   dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' Runs an action that opens modal windows and hands each window that opens, in turn, to the
    ''' next handler.
    ''' </summary>
    Public Sub Modal(open As Action, ParamArray handlers As Action(Of Form)())
        Dim queue As New Queue(Of Action(Of Form))(handlers)
        Dim seen As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       Dim form As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible AndAlso Not seen.Contains(f))
                                       If form Is Nothing OrElse queue.Count = 0 Then Return
                                       seen.Add(form)
                                       queue.Dequeue()(form)
                                   End Sub
            timer.Start()
            open()
        End Using
        Assert.Empty(queue)
    End Sub
End Module
