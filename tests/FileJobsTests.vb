''' <summary>
''' Start, closing, Open, Save, Save As, Default and About, through the window.
''' </summary>
Public Class FileJobsTests

    <Fact>
    Public Sub Start_RestoresTheLastSession()
        Using h As New FormHarness(
            Sub()
                ' Edits the copied Garneza_Cur.cfg before frmConfig is built, so the window must
                ' show what the file holds. parts(0) is the ParameterCOM, and parts(2) is the
                ' table that CAN mode 1 binds to the input grid.
                Dim parts = FormHarness.ReadCfg("Garneza_Cur.cfg")
                Dim param = CType(parts(0), ParameterCOM)
                param.ComPort = "COM7"
                param.CurrentAddr = 17
                param.RS485Baudrate = 4
                param.CANMode = 1
                ' A J1939Name8 of &H80 is expected to show as a ticked chkArbitraryAddrCapable.
                param.J1939Name8 = &H80
                CType(parts(2), DataTable).Rows(0)(0) = 30100
                FormHarness.WriteCfg("Garneza_Cur.cfg", parts)
            End Sub)
            Assert.Equal("COM7", h.Text("PortNameTextBox"))
            Assert.Equal("17", h.Text("txtCurrentModbusAddr"))
            ' The stored RS485Baudrate is used as the combo index, so 4 comes back as
            ' SelectedIndex 4.
            Assert.Equal(4, h.Index("cmbRS485BaudRate"))
            Assert.Equal(1, h.Index("cmbCANMode"))
            Assert.True(CType(h.Item("chkArbitraryAddrCapable"), CheckBox).Checked)
            Dim grid = CType(h.Item("dgvInputTable"), DataGridView)
            ' Assert.Same requires the grid to be bound to the very table held in the form's
            ' field, not to a copy of it.
            Assert.Same(h.Table("inputData_CAN_11"), grid.DataSource)
            Assert.Equal(30100, h.Table("inputData_CAN_11").Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub Start_WithNoLastSession_ShowsTheBuiltValuesAndClosingWritesThem()
        ' The delete runs in the working folder, so frmConfig starts without a last session file,
        ' and LoadDone must still be set.
        Using h As New FormHarness(Sub() File.Delete("Garneza_Cur.cfg"))
            Assert.True(CBool(h.Item("LoadDone")))
            Assert.Equal("COM2", h.Text("PortNameTextBox"))
            Assert.Equal(30023, h.Table("inputData_J1939").Rows(0)(0))
            ' Close alone recreates Garneza_Cur.cfg. The values the window built, COM2 and the
            ' J1939 input address 30023, must come back from it, with the J1939 input table as
            ' part 1.
            h.Form.Close()
            Dim parts = FormHarness.ReadCfg(Path.Combine(h.Folder, "Garneza_Cur.cfg"))
            Assert.Equal("COM2", CType(parts(0), ParameterCOM).ComPort)
            Assert.Equal(30023, CType(parts(1), DataTable).Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub Closing_WritesTheWindowBack()
        ' Values are set directly, without Validating, and Close must still write them: the
        ' address and CAN mode into ParameterCOM, and the cell into outputData_CAN_29, which is
        ' part 6 of the file.
        Using h As New FormHarness()
            h.Item("txtCurrentModbusAddr").Text = "33"
            CType(h.Item("cmbCANMode"), ComboBox).SelectedIndex = 2
            h.Table("outputData_CAN_29").Rows(1)(2) = 99999
            h.Form.Close()
            Dim parts = FormHarness.ReadCfg(Path.Combine(h.Folder, "Garneza_Cur.cfg"))
            Assert.Equal(33, CType(parts(0), ParameterCOM).CurrentAddr)
            Assert.Equal(2, CType(parts(0), ParameterCOM).CANMode)
            Assert.Equal(99999, CType(parts(6), DataTable).Rows(1)(2))
        End Using
    End Sub

    <Fact>
    Public Sub Save_ThenOpen_BringsTheSavedValueBack()
        Using h As New FormHarness()
            Dim saved = Path.Combine(h.Folder, "saved.cfg")
            ' The first Save has no file name yet and asks for one.
            FormHarness.Answering(Sub() h.Click("SaveToolStripMenuItem"), FormHarness.FileAnswer(saved))
            ' The second Save reuses the remembered file name. No dialog is answered here, so one
            ' that opened would block on ShowDialog.
            h.Item("txtJ1939Address").Text = "44"
            h.Click("SaveToolStripMenuItem")
            h.Item("txtJ1939Address").Text = "55"
            ' A menu click leaves a NAME byte unchecked: Save stops on it and keeps the file.
            h.Item("txtName1").Text = "zz"
            Assert.Throws(Of FormatException)(Sub() h.Click("SaveToolStripMenuItem"))
            ' Getting 44 back shows that the refused Save left the file as the previous Save wrote
            ' it.
            FormHarness.Answering(Sub() h.Click("OpenToolStripMenuItem"), FormHarness.FileAnswer(saved))
            Assert.Equal("44", h.Text("txtJ1939Address"))
        End Using
    End Sub

    ''' <summary>A type that the program never writes into a .cfg file; notes when one is made.</summary>
    <Serializable>
    Public Class Foreign
        ''' <summary>
        ''' Shared, so the flag outlives the instance and can be read after Open returns. It must be
        ''' reset before each use.
        ''' </summary>
        Public Shared Made As Boolean

        ''' <summary>
        ''' BinaryFormatter calls this once a Foreign has been rebuilt from a stream, so Made turns
        ''' True only if one was deserialized.
        ''' </summary>
        <Runtime.Serialization.OnDeserialized>
        Private Sub Noted(context As Runtime.Serialization.StreamingContext)
            Made = True
        End Sub
    End Class

    <Fact>
    Public Sub Open_MakesNoObjectOfATypeThatSaveDoesNotWrite()
        Using h As New FormHarness()
            Dim other = Path.Combine(h.Folder, "other.cfg")
            ' The file holds a single Foreign, not the seven parts of a .cfg file.
            FormHarness.WriteCfg(other, {New Foreign})
            ' Reset after writing, so that only a deserialization during Open can set it.
            Foreign.Made = False
            ' Any exception type passes. What matters is that Open fails before a Foreign is made
            ' and that the window keeps its values.
            Assert.ThrowsAny(Of Exception)(Sub() FormHarness.Answering(Sub() h.Click("OpenToolStripMenuItem"), FormHarness.FileAnswer(other)))
            Assert.False(Foreign.Made)
            Assert.Equal("COM2", h.Text("PortNameTextBox"))
        End Using
    End Sub

    <Fact>
    Public Sub SaveAs_WritesAFileThatOpenReads()
        Using h As New FormHarness()
            Dim saved = Path.Combine(h.Folder, "other.cfg")
            ' Row 0, column 2 of the J1939 input table. Part 1 of the file written by Save As must
            ' hold it.
            h.Table("inputData_J1939").Rows(0)(2) = 65226
            FormHarness.Answering(Sub() h.Click("SaveASToolStripMenuItem"), FormHarness.FileAnswer(saved))
            Assert.Equal(65226, CType(FormHarness.ReadCfg(saved)(1), DataTable).Rows(0)(2))
            ' Changed, so that only Open can put 65226 back.
            h.Table("inputData_J1939").Rows(0)(2) = 1
            FormHarness.Answering(Sub() h.Click("OpenToolStripMenuItem"), FormHarness.FileAnswer(saved))
            Assert.Equal(65226, h.Table("inputData_J1939").Rows(0)(2))
            ' After Open the grid must still be bound to the table held in the form's field.
            Assert.Same(h.Table("inputData_J1939"), CType(h.Item("dgvInputTable"), DataGridView).DataSource)
        End Using
    End Sub

    <Fact>
    Public Sub Default_LoadsTheFactoryValuesAndKeepsThePortShown()
        Using h As New FormHarness()
            h.Item("PortNameTextBox").Text = "COM9"
            CType(h.Item("cmbRS485BaudRate"), ComboBox).SelectedIndex = 3
            CType(h.Item("ParityComboBox"), ComboBox).SelectedIndex = 2
            CType(h.Item("cmbStopbits"), ComboBox).SelectedIndex = 1
            h.Item("txtCurrentModbusAddr").Text = "9"
            h.Item("txtJ1939Address").Text = "77"
            h.Item("txtNewModbusAddr").Text = "5"
            h.Table("inputData_J1939").Rows(0)(0) = 30500
            ' btnDefault must leave the port name, baud rate, parity, stop bits and current Modbus
            ' address as typed. The J1939 address, the new Modbus address and the J1939 input
            ' table go back to 1, 1 and 30023.
            h.Click("btnDefault")
            Assert.Equal("COM9", h.Text("PortNameTextBox"))
            Assert.Equal(3, h.Index("cmbRS485BaudRate"))
            Assert.Equal(2, h.Index("ParityComboBox"))
            Assert.Equal(1, h.Index("cmbStopbits"))
            Assert.Equal("9", h.Text("txtCurrentModbusAddr"))
            Assert.Equal("1", h.Text("txtJ1939Address"))
            Assert.Equal("1", h.Text("txtNewModbusAddr"))
            Assert.Equal(30023, h.Table("inputData_J1939").Rows(0)(0))
        End Using
    End Sub

    <Fact>
    Public Sub About_OpensAndCloses()
        Using h As New FormHarness()
            Dim shown As Form = Nothing
            ' The About box is not a message box, so it goes to the dialog action, which presses
            ' its AcceptButton.
            FormHarness.Answering(Sub() h.Click("AboutToolStripMenuItem"),
                                  Sub(box)
                                      shown = box
                                      CType(box.AcceptButton, Button).PerformClick()
                                  End Sub)
            Assert.IsType(Of AboutBox1)(shown)
            ' Pressing AcceptButton must both hide the box and take it out of
            ' Application.OpenForms.
            Assert.False(shown.Visible)
            Assert.DoesNotContain(shown, Application.OpenForms.Cast(Of Form)())
        End Using
    End Sub

End Class
