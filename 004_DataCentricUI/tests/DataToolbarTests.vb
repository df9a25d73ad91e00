Imports Xunit

Public Class DataToolbarTests

    <Fact>
    Public Sub MovesShowTheRowAndCountIt()
        Using f As New BoundForm(True)
            ' The form opens on row 1 of 3, filled from Ada's row.
            Assert.Equal("1 of 3", f.RecordLabel)
            Assert.Equal("Ada", f.txtName.Text)
            f.Click("btnForward")
            Assert.Equal("2 of 3", f.RecordLabel)
            Assert.Equal("41", f.txtAge.Text)
            ' False in Active shows as Unchecked, and Level "B" checks the button tagged "B".
            Assert.Equal(CheckState.Unchecked, f.chkActive.CheckState)
            Assert.True(f.rdoB.Checked)
            f.Click("btnLastRecord")
            Assert.Equal("3 of 3", f.RecordLabel)
            Assert.Equal("Grace", f.txtName.Text)
            f.Click("btnBack")
            Assert.Equal("Alan", f.txtName.Text)
            f.Click("btnFirstRecord")
            Assert.Equal("1 of 3", f.RecordLabel)
            ' Back at the first row stays on row 1.
            f.Click("btnBack")
            Assert.Equal("1 of 3", f.RecordLabel)
        End Using
    End Sub

    <Fact>
    Public Sub EditingMarksDirtyUndoRefillsAndSaveCopiesIntoTheRow()
        Using f As New BoundForm(True)
            Dim states As New List(Of Boolean)
            AddHandler f.Fields.DirtyChanged, Sub(s, e) states.Add(e.Dirty)
            f.txtName.Text = "Augusta"
            ' The first edit raises DirtyChanged once, with True.
            Assert.Equal({True}, states.ToArray())
            Assert.True(f.Button("btnSave").Enabled)
            Assert.True(f.Button("btnUndo").Enabled)
            ' While the form is dirty, Save and Undo are enabled and the moves are disabled.
            Assert.False(f.Button("btnForward").Enabled)
            Assert.False(f.Button("btnFirstRecord").Enabled)

            ' Undo refills the controls from the row and clears dirty, so Save is disabled again.
            f.Click("btnUndo")
            Assert.Equal("Ada", f.txtName.Text)
            Assert.False(f.Button("btnSave").Enabled)

            f.txtName.Text = "Augusta"
            f.Click("btnSave")
            ' Fields.DataTable is the same object as Table, so Save writes straight into Table's
            ' row and re-enables the moves.
            Assert.Equal("Augusta", f.Table.Rows(0)("Name"))
            Assert.False(f.Fields.IsDirty)
            Assert.True(f.Button("btnForward").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingAnotherRadioButtonMarksTheFormDirty()
        Using f As New BoundForm(True)
            ' Clicking another radio button alone makes the form dirty, and Save stores its Tag.
            f.rdoB.PerformClick()
            Assert.True(f.Fields.IsDirty)
            Assert.True(f.Button("btnSave").Enabled)
            f.Click("btnSave")
            Assert.Equal("B", f.Table.Rows(0)("Level"))
        End Using
    End Sub

    <Fact>
    Public Sub PickingADateMarksTheFormDirty()
        Using f As New BoundForm(True)
            Dim states As New List(Of Boolean)
            AddHandler f.Fields.DirtyChanged, Sub(s, e) states.Add(e.Dirty)
            ' the calendar sets Value and raises only ValueChanged
            f.dtpJoined.Value = New Date(1815, 12, 12)
            Assert.Equal({True}, states.ToArray())
            Assert.True(f.Button("btnSave").Enabled)
            f.Click("btnSave")
            Assert.Equal(New Date(1815, 12, 12), f.Table.Rows(0)("Joined"))
        End Using
    End Sub

    <Fact>
    Public Sub MoveWithUnsavedChangesAsksAndCancelStays()
        Using f As New BoundForm(True)
            f.txtName.Text = "Changed"
            ' the toolbar disables its moves while dirty; a caller that moves anyway is asked first
            f.Button("btnForward").Enabled = True
            ' Cancel keeps both the edit and the current row; the prompt ends with the changed
            ' field's name.
            Dim prompt As String = f.Click("btnForward", "Cancel")
            Assert.Contains("There are changes that have not been saved", prompt)
            Assert.EndsWith(" - Name.", prompt)
            Assert.Equal("1 of 3", f.RecordLabel)
            Assert.Equal("Changed", f.txtName.Text)

            f.Button("btnForward").Enabled = True
            ' OK lets the move go ahead to row 2.
            f.Click("btnForward", "OK")
            Assert.Equal("2 of 3", f.RecordLabel)
        End Using
    End Sub

    <Fact>
    Public Sub NewRaisesNewRowRequestedAndMovesToTheNewRow()
        Using f As New BoundForm(True)
            AddHandler f.Toolbar.NewRowRequested, Sub(s, e) e.NewRow("Name") = "Newcomer"
            ' New appends a row filled by the handler and moves to it, so the count goes to 4 and
            ' the form shows "4 of 4".
            f.Click("btnNew")
            Assert.Equal(4, f.Table.Rows.Count)
            Assert.Equal("4 of 4", f.RecordLabel)
            Assert.Equal("Newcomer", f.txtName.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AnEmptyTableShowsNoRecordAndDirtyCheckingGoesOn()
        Using f As New BoundForm(False)
            f.Fields.DataTable = f.Table
            f.Fields.FillControls()
            ' An empty table shows "0 of 0", and FillDataRow with no current row does not throw.
            Assert.Equal("0 of 0", f.RecordLabel)
            f.Fields.FillDataRow()

            Dim states As New List(Of Boolean)
            AddHandler f.Fields.DirtyChanged, Sub(s, e) states.Add(e.Dirty)
            ' After a row is added, moving to the last row shows "1 of 1", and an edit still
            ' raises DirtyChanged once with True.
            f.Table.Rows.Add("Ada", 36, True, "A", New Date(1815, 12, 10))
            f.Click("btnLastRecord")
            Assert.Equal("1 of 1", f.RecordLabel)
            f.txtName.Text = "Augusta"
            Assert.Equal({True}, states.ToArray())
        End Using
    End Sub
End Class
