' Record-navigation toolbar that fills a private DataSet through a SqlDataAdapter, hands its first
' table to a FieldManager, and moves that manager's row index with first, back, forward, last and
' new buttons. The FieldManager copies between controls and rows: FillControls shows the current
' row and FillDataRow writes edits back. Its DirtyChanged and FillControlsInvoked events drive the
' button states and the record label. FieldManager and SQLDataAdapter must be set, and LoadData
' run, before SaveData or the buttons are used; the Save button never calls the adapter, so only
' SaveData reaches the database.
Imports System.Data.Sql
Imports System.Data.SqlClient
Public Class DataToolbar

    Public Event ActionFinished(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Stays Nothing until LoadData runs, which SaveData checks; only Tables(0) is ever used.
    ''' </summary>
    Private dsInternalDataset As DataSet

    Private fmFieldManager As FieldManager
    Private mValidationManager As ValidationManager
    Private mSQLDataAdapter As SqlDataAdapter

    Private m_sDisplayField As String

    Public Property FieldManager() As FieldManager
        Get
            Return fmFieldManager
        End Get
        Set(ByVal Value As FieldManager)
            fmFieldManager = Value
            ' Handlers attach only for a non-null manager: DirtyChanged toggles the buttons, and
            ' FillControlsInvoked refreshes the record label after every FillControls.
            If Not fmFieldManager Is Nothing Then
                AddHandler fmFieldManager.DirtyChanged, AddressOf FieldManager_DirtyChanged
                AddHandler fmFieldManager.FillControlsInvoked, AddressOf UpdateRecordNumber
            End If
        End Set

    End Property

    Public Property ValidationManager() As ValidationManager

        Get
            Return mValidationManager
        End Get


        Set(ByVal Value As ValidationManager)

            mValidationManager = Value

        End Set


    End Property
    Public Property SQLDataAdapter() As SqlDataAdapter

        Get
            Return mSQLDataAdapter
        End Get


        Set(ByVal Value As SqlDataAdapter)

            mSQLDataAdapter = Value

        End Set


    End Property

    Public Property DisplayField() As String
        Get
            Return m_sDisplayField
        End Get


        Set(ByVal Value As String)

            m_sDisplayField = Value

        End Set

    End Property


    Public Sub LoadData()

        If SQLDataAdapter Is Nothing Then
            Throw New InvalidOperationException("No SQLDataAdapter configured - LoadData cannot be accessed.")
        End If

        ' A fresh DataSet on each load means tables from an earlier Fill do not linger, so
        ' Tables(0) is always the first result set of this Fill.
        dsInternalDataset = New DataSet

        SQLDataAdapter.Fill(dsInternalDataset)
        FieldManager.DataTable = dsInternalDataset.Tables(0)

        FieldManager.FillControls()


    End Sub
    Public Sub SaveData()


        If SQLDataAdapter Is Nothing Then
            Throw New InvalidOperationException("No SQLDataAdapter configured - SaveData cannot be accessed.")
        End If
        ' Update needs the same DataSet that was filled, because it sends the row changes tracked
        ' there.
        If dsInternalDataset Is Nothing Then
            Throw New InvalidOperationException("Cannot save data because LoadData has not been run.")
        End If

        ' Inserted, modified and deleted rows of the table are sent through the adapter's
        ' configured commands.
        SQLDataAdapter.Update(dsInternalDataset.Tables(0))

    End Sub


    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' Cancel in CheckDirtyField leaves the record where it is; OK goes on, and FillControls
        ' then overwrites the edited controls with the target row.
        If FieldManager.IsDirty Then
            If CheckDirtyField() Then
                Exit Sub
            End If
        End If
        ' Index 0 is the first row, so the guard stops at the start; ActionFinished is raised even
        ' when nothing moved.
        If FieldManager.DataRowIndex > 0 Then
            FieldManager.DataRowIndex -= 1
            FieldManager.FillControls()
        End If

        RaiseEvent ActionFinished(Me, New EventArgs)

    End Sub

    Private Sub btnForward_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnForward.Click
        If FieldManager.IsDirty Then
            If CheckDirtyField() Then
                Exit Sub
            End If
        End If
        ' If the index setter throws, the message is shown and the index keeps whatever the setter
        ' left.
        Try
            FieldManager.DataRowIndex += 1
        Catch
            MsgBox("No more undeleted rows left")
        End Try
        ' Keeps FillControls from running past the end: with 3 rows, an index of 3 is skipped.
        If FieldManager.DataRowIndex < FieldManager.DataTable.Rows.Count Then
            FieldManager.FillControls()
        End If

        RaiseEvent ActionFinished(Me, New EventArgs)


    End Sub

    Private Sub btnLastRecord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLastRecord.Click
        If FieldManager.IsDirty Then
            If CheckDirtyField() Then
                Exit Sub
            End If
        End If
        ' An empty table gives an index of -1 here.
        FieldManager.DataRowIndex = FieldManager.DataTable.Rows.Count - 1
        FieldManager.FillControls()

        RaiseEvent ActionFinished(Me, New EventArgs)


    End Sub

    Private Sub btnFirstRecord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirstRecord.Click
        If FieldManager.IsDirty Then
            If CheckDirtyField() Then
                Exit Sub
            End If
        End If
        FieldManager.DataRowIndex = 0
        FieldManager.FillControls()

        RaiseEvent ActionFinished(Me, New EventArgs)


    End Sub

    ''' <summary>
    ''' Returns True when the user cancels, telling the caller to stop. With dirty fields Name and
    ''' City the prompt reads "There are changes that have not been saved -  - Name - City."
    ''' </summary>
    Private Function CheckDirtyField() As Boolean
        Dim Field As FieldBase
        Dim i As Integer
        Dim rReturnCode As MsgBoxResult
        Dim strPrompt As String
        Dim strNamePrompt As String

        strNamePrompt = ""

        For i = 0 To FieldManager.Fields.Count - 1
            Field = FieldManager.Item(i)
            If Field.IsDirty(FieldManager.CurrentRow) Then
                strNamePrompt = strNamePrompt & " - " & Field.Name
            End If
        Next

        strPrompt = "There are changes that have not been saved - " & strNamePrompt & "."

        rReturnCode = MsgBox(strPrompt, MsgBoxStyle.OkCancel)

        ' Any result other than Cancel counts as permission to move on.
        Select Case rReturnCode
            Case MsgBoxResult.Cancel
                Return True  'Does not move to the new record
            Case Else
                Return False

        End Select

    End Function

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Validation is optional; when a manager is set, any invalid field blocks the save and its
        ' summary is shown.
        If Not ValidationManager Is Nothing Then
            If ValidationManager.InvalidCount > 0 Then

                MsgBox("Invalid data detected. Please address the following before saving the record:" & vbNewLine & vbNewLine & ValidationManager.ValidationSummary)
                Exit Sub
            End If
        End If
        ' Writes the controls into the current DataRow only; SaveData must still be called to
        ' update the database.
        FieldManager.FillDataRow()
        RaiseEvent ActionFinished(Me, New EventArgs)

    End Sub

    Private Sub FieldManager_DirtyChanged(ByVal sender As Object, ByVal e As DirtyChangedEventArgs)
        FixControlStates(e.Dirty)

    End Sub

    Private Sub btnUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUndo.Click
        ' Refilling from the current row replaces unsaved edits in the controls.
        FieldManager.FillControls()

        RaiseEvent ActionFinished(Me, New EventArgs)

    End Sub

    ''' <summary>
    ''' A dirty state locks navigation, New and Delete, so the user must Save or Undo first; a clean
    ''' state reverses every button.
    ''' </summary>
    Private Sub FixControlStates(ByVal bDirtyState As Boolean)
        If bDirtyState = True Then
            'Controls in a dirty state
            btnForward.Enabled = False
            btnBack.Enabled = False
            btnFirstRecord.Enabled = False
            btnLastRecord.Enabled = False
            btnNew.Enabled = False
            btnDelete.Enabled = False
            btnSave.Enabled = True
            btnUndo.Enabled = True

        Else
            'Controls in a clean state
            btnForward.Enabled = True
            btnBack.Enabled = True
            btnFirstRecord.Enabled = True
            btnLastRecord.Enabled = True
            btnNew.Enabled = True
            btnDelete.Enabled = True
            btnSave.Enabled = False
            btnUndo.Enabled = False

        End If
    End Sub


    Private Sub DataToolbar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The toolbar starts clean, with Save and Undo disabled.
        FixControlStates(False)
    End Sub

    ''' <summary>
    ''' Lets handlers fill required columns on the row before Rows.Add applies the table's
    ''' constraints.
    ''' </summary>
    Public Event NewRowRequested(ByVal sender As Object, ByVal e As NewRowEventArgs)

    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Dim drNewRow As DataRow
        Dim neaNewRowEventArgs As New NewRowEventArgs

        ' NewRow gives a row with the table's schema that is not yet in Rows.
        drNewRow = FieldManager.DataTable.NewRow

        neaNewRowEventArgs.NewRow = drNewRow

        RaiseEvent NewRowRequested(Me, neaNewRowEventArgs)


        Try
            FieldManager.DataTable.Rows.Add(drNewRow)
        Catch ex As Exception
            ' The original exception is replaced by this message.
            Throw New InvalidOperationException("Unable to add a new row. This may be due to database constraints. The NewRowRequested event can be used to prepare the data row for use.")

        End Try
        ' Rows.Add appends, so the new row is at the last index.
        FieldManager.DataRowIndex = FieldManager.DataTable.Rows.Count - 1
        FieldManager.FillControls()

        RaiseEvent ActionFinished(Me, New EventArgs)




    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        MsgBox("Delete not implemented")
    End Sub

    ''' <summary>
    ''' Shows a 1-based position: index 0 of 5 rows reads "1 of 5".
    ''' </summary>
    Private Sub UpdateRecordNumber()


        Dim iCurrent As Integer = FieldManager.DataRowIndex + 1
        Dim iTotal As Integer = FieldManager.DataTable.Rows.Count

        lblRecordNumber.Text = iCurrent.ToString & " of " & iTotal.ToString

    End Sub

    Public Sub FillComboBox()


    End Sub
End Class

''' <summary>
''' Carries the detached new row to NewRowRequested handlers; the same DataRow object is added to
''' the table afterwards, so changes made by handlers are kept.
''' </summary>
Public Class NewRowEventArgs
    Inherits EventArgs

    Private m_drNewRow As DataRow

    Public Property NewRow() As DataRow
        Get
            Return m_drNewRow
        End Get
        Set(ByVal Value As DataRow)
            m_drNewRow = Value
        End Set
    End Property

End Class
