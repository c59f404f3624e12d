<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs one frmConfig as the program starts it, in a working folder of its own that holds
''' copies of Garneza_Cur.cfg and Default.cfg, and answers the modal boxes it opens.
''' </summary>
Public Class FormHarness
    Implements IDisposable

    Private Const Hidden As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
    Public Shared ReadOnly CfgNames As String() = {"Garneza_Cur.cfg", "Default.cfg"}
    Public ReadOnly Folder As String
    Public ReadOnly Form As frmConfig
    Private ReadOnly OldFolder As String

    ''' <param name="prepare">Runs in the working folder before the window starts.</param>
    Public Sub New(Optional prepare As Action = Nothing)
        OldFolder = Environment.CurrentDirectory
        Folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Folder)
        For Each name In CfgNames
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name), Path.Combine(Folder, name))
        Next
        Environment.CurrentDirectory = Folder
        If prepare IsNot Nothing Then prepare()
        Form = New frmConfig()
        Form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>A control (WithEvents fields are properties) or a field of the form.</summary>
    Public Function Item(name As String) As Object
        Dim prop = GetType(frmConfig).GetProperty(name, Hidden)
        If prop IsNot Nothing Then Return prop.GetValue(Form)
        Return GetType(frmConfig).GetField(name, Hidden).GetValue(Form)
    End Function

    Public Function Text(name As String) As String
        Return CType(Item(name), Control).Text
    End Function

    Public Function Index(name As String) As Integer
        Return CType(Item(name), ComboBox).SelectedIndex
    End Function

    Public Function Table(name As String) As DataTable
        Return CType(Item(name), DataTable)
    End Function

    ''' <summary>Clicks a button or menu item of the form.</summary>
    Public Sub Click(name As String)
        Dim target = Item(name)
        If TypeOf target Is ToolStripItem Then
            CType(target, ToolStripItem).PerformClick()
        Else
            CType(target, Button).PerformClick()
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>Picks an entry of a combo box as a click in its list does under Mono: selects it, commits
    ''' the choice, and raises SelectedIndexChanged also when the entry was already chosen.</summary>
    Public Sub Choose(name As String, index As Integer)
        Dim box = CType(Item(name), ComboBox)
        Dim same = box.SelectedIndex = index
        box.SelectedIndex = index
        GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", Hidden).Invoke(box, {EventArgs.Empty})
        If same Then GetType(ComboBox).GetMethod("OnSelectedIndexChanged", Hidden).Invoke(box, {EventArgs.Empty})
    End Sub

    ''' <summary>Types text into a text box and leaves it: Validating, then Validated unless refused.</summary>
    Public Function Enter(name As String, value As String) As Boolean
        Dim box = CType(Item(name), Control)
        box.Text = value
        Dim e As New System.ComponentModel.CancelEventArgs
        GetType(Control).GetMethod("OnValidating", Hidden).Invoke(box, {e})
        If Not e.Cancel Then GetType(Control).GetMethod("OnValidated", Hidden).Invoke(box, {EventArgs.Empty})
        Return Not e.Cancel
    End Function

    ''' <summary>Edits one cell of a grid as a user does: starts editing, types, ends the edit.</summary>
    Public Sub Edit(gridName As String, row As Integer, column As Integer, value As String)
        Dim grid = CType(Item(gridName), DataGridView)
        grid.CurrentCell = grid.Rows(row).Cells(column)
        grid.BeginEdit(True)
        grid.EditingControl.Text = value
        grid.EndEdit()
        Application.DoEvents()
    End Sub

    ''' <summary>Connects to the named port (a stand-in's pty in the working folder).</summary>
    Public Sub Connect(port As String)
        Item("PortNameTextBox").Text = port
        Assert.Empty(Answering(Sub() Click("ConnectBut")))
        Assert.True(CType(Item("SerialPort1"), IO.Ports.SerialPort).IsOpen)
    End Sub

    ''' <summary>Brings the Registers Map tab to the front, so that its buttons can be clicked.</summary>
    Public Sub ShowMapTab()
        CType(Item("TabMap"), TabControl).SelectedIndex = 1
        Application.DoEvents()
    End Sub

    Public Function Grid(name As String) As DataGridView
        Return CType(Item(name), DataGridView)
    End Function

    ''' <summary>Calls a private method of the form, such as an event handler.</summary>
    Public Function Invoke(name As String, ParamArray args As Object()) As Object
        Return GetType(frmConfig).GetMethod(name, Hidden).Invoke(Form, args)
    End Function

    ''' <summary>
    ''' Runs the action; while it runs, each message box is read and closed, and each other
    ''' modal form is handed to dialog. Returns the texts of the message boxes in order.
    ''' </summary>
    Public Shared Function Answering(action As Action, Optional dialog As Action(Of Form) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each box In Application.OpenForms.Cast(Of Form)().ToList()
                    If box.GetType().Name = "MessageBoxForm" Then
                        seen.Add(CStr(box.GetType().GetField("msgbox_text", Hidden).GetValue(box)))
                        box.Close()
                    ElseIf box.Modal AndAlso box.Visible AndAlso dialog IsNot Nothing Then
                        dialog(box)
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
        Return seen
    End Function

    ''' <summary>
    ''' Answers a file dialog: goes to the file's folder, types its name and presses the Open or
    ''' Save button.
    ''' </summary>
    Public Shared Function FileAnswer(fileName As String) As Action(Of Form)
        Return Sub(box)
                   Dim owner = box.GetType().GetField("owner", Hidden).GetValue(box)
                   Dim view = GetType(FileDialog).GetField("mwfFileView", Hidden).GetValue(owner)
                   view.GetType().GetMethod("ChangeDirectory", {GetType(Object), GetType(String)}).Invoke(view, {Nothing, Path.GetDirectoryName(fileName)})
                   CType(GetType(FileDialog).GetField("fileNameComboBox", Hidden).GetValue(owner), ComboBox).Text = Path.GetFileName(fileName)
                   Dim button = CType(GetType(FileDialog).GetField("openSaveButton", Hidden).GetValue(owner), Button)
                   ' Pressed after this tick, so that a box the dialog opens is answered too.
                   box.BeginInvoke(New Action(AddressOf button.PerformClick))
               End Sub
    End Function

    ''' <summary>The seven objects of a .cfg file: ParameterCOM, then the six tables.</summary>
    Public Shared Function ReadCfg(fileName As String) As Object()
        Using stream As New FileStream(fileName, FileMode.Open, FileAccess.Read)
            Dim formatter As New BinaryFormatter
            Return Enumerable.Range(0, 7).Select(Function(i) formatter.Deserialize(stream)).ToArray()
        End Using
    End Function

    Public Shared Sub WriteCfg(fileName As String, parts As Object())
        Using stream As New FileStream(fileName, FileMode.Create, FileAccess.Write)
            Dim formatter As New BinaryFormatter
            For Each part In parts
                formatter.Serialize(stream, part)
            Next
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then
            ' Closing validates the field last typed in, which may refuse it with a message.
            Answering(AddressOf Form.Close)
            Form.Dispose()
        End If
        Environment.CurrentDirectory = OldFolder
        Directory.Delete(Folder, True)
    End Sub
End Class
