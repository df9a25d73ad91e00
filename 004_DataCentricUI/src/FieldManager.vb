' Binds Windows Forms controls to the columns of one DataRow and tracks whether the controls
' differ from that row. FieldManager wraps each bound control in a FieldBase subclass chosen by
' control type. It keeps these in a SortedList keyed by control name. It takes the current row
' either from a DataTable by index or, in RowOnly mode, directly. FillControls copies row values
' into the controls and FillDataRow copies them back, each skipping fields whose Direction
' excludes it. Control events hooked in AddField call a shared check that compares fields with the
' current row and raises DirtyChanged only when the overall state flips. Nothing is copied until a
' current row exists.
Option Strict On
Option Explicit On 

Imports System
Imports System.ComponentModel
Imports System.ComponentModel.Design

''' <summary>
''' Component that owns the field list and the row state. Most of its properties are hidden from the
''' property grid and kept out of designer serialization, so they are set in code at run time.
''' </summary>
Public Class FieldManager
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    ''' <summary>
    ''' Runs the parameterless constructor first, so the field list exists, then adds this instance
    ''' to the given container so it is disposed with the form's other components.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        ' Keyed by control name, so fields are ordered by that name rather than by the order they
        ' were added.
        colFields = New SortedList()
    End Sub 'New

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The component container is released only on an explicit Dispose, not from a finalizer.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    ''' <summary>
    ''' Maps each control name (String) to its FieldBase. The loops below walk it by index, in key
    ''' order.
    ''' </summary>
    Private colFields As SortedList

    ''' <summary>
    ''' Raised at the end of FillControls, after every field has been filled but while dirty
    ''' checking is still suspended.
    ''' </summary>
    Public Event FillControlsInvoked()
    ''' <summary>
    ''' Raised at the start of FillDataRow, so handlers run before any field writes to the row, even
    ''' when there is no current row.
    ''' </summary>
    Public Event FillDataRowInvoked()

    ''' <summary>
    ''' Scans the direct children of the given control, asks the provider which data column each is
    ''' bound to, and creates the matching field wrapper for each bound one. Controls nested inside
    ''' a child are not visited on their own; a Panel's radio buttons are handled by its
    ''' PanelOptionField. The method ends in table mode, so CurrentRow cannot be set directly until
    ''' RowOnly is set again.
    ''' </summary>
    Public Sub AddContainer(ByVal frmDataForm As System.Windows.Forms.Control, ByVal FieldProvider As FieldManagerProvider)
        Dim c As System.Windows.Forms.Control
        Dim fb As FieldBase = Nothing
        Dim sField As String

        For Each c In frmDataForm.Controls
            sField = FieldProvider.GetDataField(c)

            ' An empty column name means the control is not bound, and it is skipped.
            If sField <> "" Then
                ' The type tests are separate Ifs, so a control matching more than one gets the
                ' wrapper of the last test it passes. ListControl covers both ComboBox and
                ' ListBox.
                If TypeOf c Is System.Windows.Forms.TextBox Then
                    fb = New TextBoxField(sField, c)
                End If
                If TypeOf c Is System.Windows.Forms.Label Then
                    fb = New LabelField(sField, c)
                End If
                If TypeOf c Is System.Windows.Forms.CheckBox Then
                    fb = New CheckBoxField(sField, c)
                End If
                If TypeOf c Is System.Windows.Forms.Panel Then
                    fb = New PanelOptionField(sField, c)
                End If
                If TypeOf c Is System.Windows.Forms.ListControl Then
                    fb = New BoundListControlField(sField, c)
                End If
                If TypeOf c Is System.Windows.Forms.DateTimePicker Then
                    fb = New DatePickerField(sField, c)
                End If

                ' The direction decides whether FillControls, FillDataRow or both touch this
                ' field.
                fb.Direction = FieldProvider.GetDirection(c)

                AddField(fb)
            End If
        Next

        ' Leaving RowOnly False keeps DataRowIndex writable, which the DataTable setter relies on.
        RowOnly = False
    End Sub

    ''' <summary>
    ''' The index is a position in the name-sorted list, not the order of addition. An index outside
    ''' 0 to FieldCount - 1 makes GetByIndex throw.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property Item(ByVal iIndex As Integer) As FieldBase
        Get
            Return CType(colFields.GetByIndex(iIndex), FieldBase)
        End Get
    End Property

    ''' <summary>
    ''' Returning False tells the designer never to write this property into generated code. The
    ''' other ShouldSerialize functions below follow the same pattern.
    ''' </summary>
    Public Function ShouldSerializeItem() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Looks a field up by control name. A name not in the list yields Nothing rather than an
    ''' error.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property Item(ByVal sControlName As String) As FieldBase
        Get
            Return CType(colFields(sControlName), FieldBase)
        End Get
    End Property


    <Browsable(False)> Public ReadOnly Property FieldCount() As Integer
        Get
            Return colFields.Count
        End Get
    End Property
    Public Function ShouldSerializeFieldCount() As Boolean
        Return False
    End Function

    <Browsable(False)> Public ReadOnly Property Fields() As SortedList
        Get
            ' Returns the live list itself. Entries added or removed through it change the
            ' manager's fields directly, without the event hooks that AddField sets up.
            Return Me.colFields
        End Get
    End Property

    Public Function ShouldSerializeFields() As Boolean
        Return False
    End Function

    Private msDataTable As System.Data.DataTable
    ''' <summary>
    ''' Setting the table also moves to its first row, or to no row when it is empty, through the
    ''' DataRowIndex setter. That setter throws when RowOnly is True, so the table can only be
    ''' assigned in table mode. Example: a 3-row table sets DataRowIndex to 0 and CurrentRow to
    ''' Rows(0); an empty table sets -1 and CurrentRow to Nothing.
    ''' </summary>
    <Browsable(False)> Public Property DataTable() As System.Data.DataTable
        Get
            Return msDataTable
        End Get
        Set(ByVal Value As System.Data.DataTable)
            msDataTable = Value

            If msDataTable.Rows.Count > 0 Then
                DataRowIndex = 0
            Else
                DataRowIndex = -1
            End If
        End Set
    End Property
    Public Function ShouldSerializeDataTable() As Boolean
        Return False
    End Function

    Private m_rowCurrentRow As System.Data.DataRow
    ''' <summary>
    ''' In RowOnly mode the caller supplies the row directly and DataRowIndex is left untouched. In
    ''' table mode the row changes only through DataRowIndex, and a direct set throws.
    ''' </summary>
    <Browsable(False)> Public Property CurrentRow() As System.Data.DataRow
        Get
            Return m_rowCurrentRow
        End Get
        Set(ByVal Value As System.Data.DataRow)
            If RowOnly Then
                m_rowCurrentRow = Value
            Else
                Throw New ArgumentException("Field Manager is not set to work with DataRows directly. Set the RowOnly property first.")
            End If
        End Set
    End Property
    Public Function ShouldSerializeCurrentRow() As Boolean
        Return False
    End Function

    Private msDataRowIndex As Integer
    ''' <summary>
    ''' Valid values run from -1 to Rows.Count - 1, where -1 means no current row. For a 3-row table
    ''' that is -1 to 2, and 3 throws ArgumentException. A valid value refreshes CurrentRow but does
    ''' not refill the controls; FillControls must be called for that.
    ''' </summary>
    <Browsable(False)> Public Property DataRowIndex() As Integer
        Get
            Return msDataRowIndex
        End Get
        Set(ByVal Value As Integer)
            If RowOnly Then
                Throw New System.InvalidOperationException("If RowOnly property is set to true, DataRowIndex property is read-only.")
            Else
                If DataTable Is Nothing Then
                    Throw New System.InvalidOperationException("DataTable property is not set. Cannot change the row index.")
                Else
                    If Value < -1 Or Value > (DataTable.Rows.Count - 1) Then
                        Throw New System.ArgumentException
                    Else
                        msDataRowIndex = Value

                        If msDataRowIndex >= 0 Then
                            m_rowCurrentRow = msDataTable.Rows.Item(msDataRowIndex)
                        Else
                            m_rowCurrentRow = Nothing
                        End If
                    End If
                End If
            End If
        End Set
    End Property
    Public Function ShouldSerializeDataRowIndex() As Boolean
        Return False
    End Function

    Private mbRowOnly As Boolean
    ''' <summary>
    ''' Switches between table mode, where DataRowIndex picks the row, and row mode, where the row
    ''' is assigned to CurrentRow. Changing it does not clear the current row.
    ''' </summary>
    Public Property RowOnly() As Boolean
        Get
            Return mbRowOnly
        End Get
        Set(ByVal Value As Boolean)
            mbRowOnly = Value
        End Set
    End Property

    ''' <summary>
    ''' Registers one field under its control's name and hooks the control events that drive dirty
    ''' tracking.
    ''' </summary>
    Public Sub AddField(ByVal objField As FieldBase)

        Dim ctlField As System.Windows.Forms.Control = objField.Control

        ' A control whose name is already registered makes Add throw before any handler is hooked.
        colFields.Add(ctlField.Name, objField)

        ' Click, MouseUp and KeyUp cover every control type, including check boxes that have no
        ' change event hooked here. Each of these events triggers a dirty check. A click on a
        ' radio button raises none of its panel's events, so the buttons' CheckedChanged is hooked;
        ' a date picked from a picker's calendar raises only its ValueChanged.
        AddHandler ctlField.Click, AddressOf CommonHandler
        AddHandler ctlField.MouseUp, AddressOf MouseUpHandler
        AddHandler ctlField.KeyUp, AddressOf KeyUpHandler

        If TypeOf ctlField Is System.Windows.Forms.Panel Then
            ' Only the panel's direct RadioButton children present at this moment are hooked.
            For Each rdo As System.Windows.Forms.Control In ctlField.Controls
                If TypeOf rdo Is System.Windows.Forms.RadioButton Then AddHandler CType(rdo, System.Windows.Forms.RadioButton).CheckedChanged, AddressOf CommonHandler
            Next
        End If

        If TypeOf ctlField Is System.Windows.Forms.DateTimePicker Then AddHandler CType(ctlField, System.Windows.Forms.DateTimePicker).ValueChanged, AddressOf CommonHandler

        If TypeOf ctlField Is System.Windows.Forms.TextBox Then
            Dim tb As System.Windows.Forms.TextBox = CType(ctlField, System.Windows.Forms.TextBox)
            AddHandler tb.TextChanged, AddressOf CommonHandler
        End If

        ' List controls are hooked on both TextChanged and SelectedValueChanged, so one change can
        ' run the check twice. The flip-only rule in CheckForDirtyChange keeps DirtyChanged from
        ' firing twice.
        If TypeOf ctlField Is System.Windows.Forms.ListControl Then
            Dim lst As System.Windows.Forms.ListControl = CType(ctlField, System.Windows.Forms.ListControl)
            AddHandler lst.TextChanged, AddressOf CommonHandler
            AddHandler lst.SelectedValueChanged, AddressOf CommonHandler
        End If
    End Sub

    ''' <summary>
    ''' Copies the current row into every field not marked as data-row-only. Dirty checking is
    ''' suspended during the fill because setting each control fires its change events, which would
    ''' compare the row with half-filled controls. The Finally restores checking even when a field
    ''' throws, for example an option panel with no matching button. One check then runs against the
    ''' fully filled controls.
    ''' </summary>
    Public Sub FillControls()

        m_bSuspendDirtyChecking = True
        Dim i As Integer
        Dim fb As FieldBase
        Try
            For i = 0 To colFields.Count - 1
                fb = CType(colFields.GetByIndex(i), FieldBase)

                ' With no current row (an empty table) the controls are left as they are.
                If CurrentRow IsNot Nothing AndAlso fb.Direction <> FieldManagerProvider.enuDirection.directionToDataRowOnly Then
                    fb.FillControl(CurrentRow)
                End If
            Next i
            RaiseEvent FillControlsInvoked()
        Finally
            m_bSuspendDirtyChecking = False
        End Try
        ' Runs only if the fill completed. If the last reported state was dirty and the fields now
        ' match the row, this raises DirtyChanged(False).
        Me.CheckForDirtyChange(Me)
    End Sub

    ''' <summary>
    ''' Writes control values into the current row for every field not marked as controls-only, then
    ''' rechecks dirtiness. Once the row holds the control values the fields compare equal, so dirty
    ''' controls report clean. Dirty checking is not suspended here.
    ''' </summary>
    Public Sub FillDataRow()
        Dim i As Integer
        Dim fb As FieldBase

        RaiseEvent FillDataRowInvoked()

        For i = 0 To colFields.Count - 1
            fb = CType(colFields.GetByIndex(i), FieldBase)

            If CurrentRow IsNot Nothing AndAlso fb.Direction <> FieldManagerProvider.enuDirection.directionToControlsOnly Then
                fb.FillDataRowField(CurrentRow)
            End If
        Next i
        Me.CheckForDirtyChange(Me)
    End Sub

    ''' <summary>
    ''' True only while FillControls runs; it makes CheckForDirtyChange return at once.
    ''' </summary>
    Private m_bSuspendDirtyChecking As Boolean = False

    ''' <summary>
    ''' Asks each field, in key order, whether its control differs from the current row, and stops
    ''' at the first that does. Direction is not consulted, so a field that FillDataRow never writes
    ''' can still report dirty. With no current row the result is always False.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property IsDirty() As Boolean
        Get

            If CurrentRow Is Nothing Then
                Return False
            End If

            Dim i As Integer
            Dim fb As FieldBase
            For i = 0 To colFields.Count - 1
                fb = CType(colFields.GetByIndex(i), FieldBase)
                If fb.IsDirty(CurrentRow) Then
                    Return True
                End If
            Next i

            Return False
        End Get
    End Property
    Public Function ShouldSerializeIsDirty() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Raised only when the overall dirty state changes, with the manager as sender and the new
    ''' state in the arguments.
    ''' </summary>
    Public Event DirtyChanged(ByVal sender As Object, ByVal e As DirtyChangedEventArgs)

    ''' <summary>
    ''' The three handlers forward whichever hooked event fired to the same check; the event
    ''' arguments are ignored.
    ''' </summary>
    Public Sub CommonHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        CheckForDirtyChange(sender)
    End Sub

    Public Sub MouseUpHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        CheckForDirtyChange(sender)
    End Sub

    Public Sub KeyUpHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        CheckForDirtyChange(sender)
    End Sub

    ''' <summary>
    ''' Recomputes IsDirty and compares it with LastDirty, the state last reported. Example: the
    ''' first keystroke that makes a text box differ moves the state from False to True and raises
    ''' DirtyChanged(True). Later keystrokes leave it True and raise nothing. Typing the original
    ''' text back raises DirtyChanged(False). The sender is not passed on.
    ''' </summary>
    Private Sub CheckForDirtyChange(ByVal sender As Object)
        If m_bSuspendDirtyChecking Then
            Return
        End If

        Dim bDirty As Boolean = IsDirty

        If bDirty <> LastDirty Then
            LastDirty = bDirty

            Dim args As New DirtyChangedEventArgs
            args.Dirty = bDirty

            RaiseEvent DirtyChanged(Me, args)
        End If
    End Sub

    Private mbLastDirty As Boolean = False
    ''' <summary>
    ''' Starts False and is updated by CheckForDirtyChange. Setting it from outside changes what the
    ''' next check treats as a flip.
    ''' </summary>
    <Browsable(False)> Public Property LastDirty() As Boolean
        Get
            Return mbLastDirty
        End Get
        Set(ByVal Value As Boolean)
            mbLastDirty = Value
        End Set
    End Property
    Public Function ShouldSerializeLastDirty() As Boolean
        Return False
    End Function
End Class

''' <summary>
''' Pairs one control with one column name. Each subclass supplies how to copy a value into the
''' control, copy it back into the row, and compare the two. The row passed in must contain a column
''' named by DataField, or the row indexer throws.
''' </summary>
Public MustInherit Class FieldBase
    Private msName As String
    Private msDataField As String
    Private msControl As System.Windows.Forms.Control
    Private msInvalidMessage As String
    Private m_Direction As FieldManagerProvider.enuDirection

    Public Sub New(ByVal sDataField As String, _
            ByVal ctlControl As System.Windows.Forms.Control)

        DataField = sDataField
        Control = ctlControl
    End Sub

    ''' <summary>
    ''' Falls back to DataField when no name was set. VB's string comparison treats Nothing and an
    ''' empty string as equal here, so both give the fallback.
    ''' </summary>
    Public Property Name() As String
        Get
            If msName <> "" Then
                Return msName
            Else
                Return msDataField
            End If
        End Get
        Set(ByVal Value As String)
            msName = Value
        End Set
    End Property

    Public Property DataField() As String
        Get
            Return msDataField
        End Get
        Set(ByVal Value As String)
            msDataField = Value
        End Set
    End Property
    Public Property Control() As System.Windows.Forms.Control
        Get
            Return msControl
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            msControl = Value
        End Set
    End Property

    Public Property InvalidMessage() As String
        Get
            Return msInvalidMessage
        End Get
        Set(ByVal Value As String)
            msInvalidMessage = Value
        End Set
    End Property

    Public Property Direction() As FieldManagerProvider.enuDirection
        Get
            Return m_Direction
        End Get
        Set(ByVal Value As FieldManagerProvider.enuDirection)
            m_Direction = Value
        End Set
    End Property

    Public MustOverride Sub FillControl(ByVal drCurrentRow As System.Data.DataRow)
    Public MustOverride Sub FillDataRowField(ByVal drCurrentRow As System.Data.DataRow)

    Public MustOverride ReadOnly Property IsDirty(ByVal drCurrentRow As System.Data.DataRow) As Boolean

End Class

''' <summary>
''' Maps a column to a text box's Text, treating DBNull in the row and empty text in the control as
''' the same value.
''' </summary>
Public Class TextBoxField
    Inherits FieldBase

    Private ReadOnly Property ControlToUse() As System.Windows.Forms.TextBox
        Get
            Return CType(MyBase.Control, System.Windows.Forms.TextBox)
        End Get
    End Property
    Public Sub New(ByVal sDataField As String, _
                    ByVal ctlControl As System.Windows.Forms.Control)
        MyBase.New(sDataField, ctlControl)

    End Sub

    ''' <summary>
    ''' DBNull clears the text. Any other value is shown through ToString, so numbers and dates
    ''' appear in the current culture's default format.
    ''' </summary>
    Public Overrides Sub FillControl(ByVal drCurrentRow As System.Data.DataRow)
        If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
            ControlToUse.Text = Nothing
        Else
            ControlToUse.Text = drCurrentRow.Item(Me.DataField).ToString
        End If
    End Sub

    ''' <summary>
    ''' Empty text leaves a DBNull column untouched but overwrites a non-null value with an empty
    ''' string, not DBNull. Example: the row holds 'abc' and the user clears the box, so the column
    ''' becomes ''. If the row holds DBNull and the box is empty, the column stays DBNull.
    ''' </summary>
    Public Overrides Sub FillDataRowField(ByVal drCurrentRow As System.Data.DataRow)
        If Len(ControlToUse.Text) = 0 Then
            If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                ' don't bother
                Exit Sub
            Else
                drCurrentRow.Item(Me.DataField) = ControlToUse.Text
            End If
        Else
            drCurrentRow.Item(Me.DataField) = ControlToUse.Text
        End If

    End Sub

    ''' <summary>
    ''' Compares the row value's ToString with the text. '42' typed over an integer column holding
    ''' 42 is clean, while '042' is dirty. Empty text against DBNull counts as clean.
    ''' </summary>
    Public Overrides ReadOnly Property IsDirty(ByVal drCurrentRow As System.Data.DataRow) As Boolean
        Get
            If ControlToUse.Text Is Nothing Then

                If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                    ' both dbnull
                    Return False
                Else
                    ' control dbnull, selected
                    Return True
                End If
            Else
                ' data selected
                If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                    ' data dbnull

                    If Len(ControlToUse.Text) = 0 Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    ' neither dbnull

                    If drCurrentRow.Item(Me.DataField).ToString = ControlToUse.Text Then
                        Return False
                    Else
                        Return True
                    End If

                End If
            End If
        End Get

    End Property
End Class

''' <summary>
''' Same mapping and comparison as TextBoxField, applied to a label's Text.
''' </summary>
Public Class LabelField
    Inherits FieldBase

    Private ReadOnly Property ControlToUse() As System.Windows.Forms.Label
        Get
            Return CType(MyBase.Control, System.Windows.Forms.Label)
        End Get
    End Property
    Public Sub New(ByVal sDataField As String, _
                    ByVal ctlControl As System.Windows.Forms.Control)
        MyBase.New(sDataField, ctlControl)

    End Sub

    Public Overrides Sub FillControl(ByVal drCurrentRow As System.Data.DataRow)
        If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
            ControlToUse.Text = Nothing
        Else
            ControlToUse.Text = drCurrentRow.Item(Me.DataField).ToString
        End If
    End Sub

    Public Overrides Sub FillDataRowField(ByVal drCurrentRow As System.Data.DataRow)
        If Len(ControlToUse.Text) = 0 Then
            If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                ' don't bother
                Exit Sub
            Else
                drCurrentRow.Item(Me.DataField) = ControlToUse.Text
            End If
        Else
            drCurrentRow.Item(Me.DataField) = ControlToUse.Text
        End If

    End Sub

    Public Overrides ReadOnly Property IsDirty(ByVal drCurrentRow As System.Data.DataRow) As Boolean
        Get
            If ControlToUse.Text Is Nothing Then

                If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                    ' both dbnull
                    Return False
                Else
                    ' control dbnull, selected
                    Return True
                End If
            Else
                ' data selected
                If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                    ' data dbnull

                    If Len(ControlToUse.Text) = 0 Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    ' neither dbnull

                    If drCurrentRow.Item(Me.DataField).ToString = ControlToUse.Text Then
                        Return False
                    Else
                        Return True
                    End If

                End If
            End If
        End Get

    End Property
End Class

''' <summary>
''' Uses the check box's three states: Indeterminate stands for DBNull, and Checked and Unchecked
''' for True and False.
''' </summary>
Public Class CheckBoxField
    Inherits FieldBase

    Private ReadOnly Property ControlToUse() As System.Windows.Forms.CheckBox
        Get
            Return CType(MyBase.Control, System.Windows.Forms.CheckBox)
        End Get
    End Property
    Public Sub New(ByVal sDataField As String, _
                    ByVal ctlControl As System.Windows.Forms.Control)
        MyBase.New(sDataField, ctlControl)

    End Sub

    Public Overrides Sub FillControl(ByVal drCurrentRow As System.Data.DataRow)
        If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
            ControlToUse.CheckState = CheckState.Indeterminate
        Else
            ' The value goes through CType to Boolean, so a numeric column holding 0 shows
            ' unchecked and any other number checked. A string other than a Boolean literal makes
            ' the conversion throw.
            If CType(drCurrentRow.Item(Me.DataField), Boolean) = True Then
                ControlToUse.CheckState = CheckState.Checked
            Else
                ControlToUse.CheckState = CheckState.Unchecked
            End If
        End If
    End Sub

    ''' <summary>
    ''' Indeterminate writes DBNull; any other state writes Checked as a Boolean.
    ''' </summary>
    Public Overrides Sub FillDataRowField(ByVal drCurrentRow As System.Data.DataRow)
        If ControlToUse.CheckState = CheckState.Indeterminate Then
            drCurrentRow.Item(Me.DataField) = (System.DBNull.Value)
        Else
            drCurrentRow.Item(Me.DataField) = CType(ControlToUse.Checked, Boolean)
        End If
    End Sub

    ''' <summary>
    ''' DBNull is clean only against Indeterminate. A stored value is clean only when the box is not
    ''' Indeterminate and Checked equals the value converted to Boolean.
    ''' </summary>
    Public Overrides ReadOnly Property IsDirty(ByVal drCurrentRow As System.Data.DataRow) As Boolean
        Get
            If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                If ControlToUse.CheckState = CheckState.Indeterminate Then
                    Return False
                Else
                    Return True
                End If
            Else
                If ControlToUse.CheckState = CheckState.Indeterminate Then
                    If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    If CType(drCurrentRow.Item(Me.DataField), Boolean) = ControlToUse.Checked Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            End If
        End Get
    End Property
End Class

''' <summary>
''' Maps a column to a list control's SelectedValue, with no selection (index -1) standing for
''' DBNull.
''' </summary>
Public Class BoundListControlField
    Inherits FieldBase

    Private ReadOnly Property ControlToUse() As System.Windows.Forms.ListControl
        Get
            Return CType(MyBase.Control, System.Windows.Forms.ListControl)
        End Get
    End Property
    Public Sub New(ByVal sDataField As String, _
                    ByVal ctlControl As System.Windows.Forms.Control)
        MyBase.New(sDataField, ctlControl)

    End Sub

    Public Overrides Sub FillControl(ByVal drCurrentRow As System.Data.DataRow)
        If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
            ControlToUse.SelectedIndex = -1
            ControlToUse.SelectedIndex = -1
        Else
            ControlToUse.SelectedValue = drCurrentRow.Item(Me.DataField)
        End If
    End Sub

    ''' <summary>
    ''' No selection writes DBNull; otherwise SelectedValue is written as it is.
    ''' </summary>
    Public Overrides Sub FillDataRowField(ByVal drCurrentRow As System.Data.DataRow)
        If ControlToUse.SelectedIndex = -1 Then
            drCurrentRow.Item(Me.DataField) = System.DBNull.Value
        Else
            drCurrentRow.Item(Me.DataField) = ControlToUse.SelectedValue
        End If
    End Sub

    ''' <summary>
    ''' Compares both sides through ToString, so an Integer 5 in the row and a String '5' as
    ''' SelectedValue count as equal. No selection is clean only against DBNull.
    ''' </summary>
    Public Overrides ReadOnly Property IsDirty(ByVal drCurrentRow As System.Data.DataRow) As Boolean
        Get
            If ControlToUse.SelectedIndex = -1 Then

                If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                    ' both dbnull
                    Return False
                Else
                    ' control dbnull, selected
                    Return True
                End If
            Else
                ' data selected
                If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                    ' data dbnull

                    If ControlToUse.SelectedIndex = -1 Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    ' neither dbnull

                    If drCurrentRow.Item(Me.DataField).ToString = ControlToUse.SelectedValue.ToString Then
                        Return False
                    Else
                        Return True
                    End If

                End If
            End If
        End Get

    End Property
End Class

''' <summary>
''' Treats a panel's radio buttons as one choice, each button's Tag holding the text stored in the
''' column. Only children whose runtime type name is exactly RadioButton take part.
''' </summary>
Public Class PanelOptionField
    Inherits FieldBase

    Private ReadOnly Property ControlToUse() As System.Windows.Forms.Panel
        Get
            Return CType(MyBase.Control, System.Windows.Forms.Panel)
        End Get
    End Property
    Public Sub New(ByVal sDataField As String, _
                    ByVal ctlControl As System.Windows.Forms.Control)
        MyBase.New(sDataField, ctlControl)

    End Sub

    ''' <summary>
    ''' DBNull unchecks every button. Otherwise the column value is trimmed and matched against each
    ''' Tag; the first match is checked and the method returns, and no match throws
    ''' InvalidOperationException. Example: a column value of 'M ' trims to 'M' and checks the
    ''' button tagged 'M'.
    ''' </summary>
    Public Overrides Sub FillControl(ByVal drCurrentRow As System.Data.DataRow)
        Dim c As System.Windows.Forms.Control
        Dim rdo As System.Windows.Forms.RadioButton
        If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
            ' set them all to false
            For Each c In ControlToUse.Controls
                If TypeName(c) = "RadioButton" Then
                    rdo = CType(c, System.Windows.Forms.RadioButton)
                    rdo.Checked = False
                End If
            Next
        Else
            For Each c In ControlToUse.Controls
                If TypeName(c) = "RadioButton" Then
                    rdo = CType(c, System.Windows.Forms.RadioButton)
                    If rdo.Tag.ToString = Trim(drCurrentRow.Item(Me.DataField).ToString) Then
                        rdo.Checked = True
                        ' done
                        Exit Sub
                    End If
                End If
            Next

            ' didn't find anyone?
            Throw New InvalidOperationException
        End If
    End Sub

    Public Overrides Sub FillDataRowField(ByVal drCurrentRow As System.Data.DataRow)
        Dim c As System.Windows.Forms.Control
        Dim rdo As System.Windows.Forms.RadioButton
        ' '~~~' marks that no checked button has been found yet.
        Dim strData As String = "~~~"

        For Each c In ControlToUse.Controls
            If TypeName(c) = "RadioButton" Then
                rdo = CType(c, System.Windows.Forms.RadioButton)
                ' If more than one button is checked, the last one in Controls order wins.
                If rdo.Checked Then
                    strData = rdo.Tag.ToString
                End If
            End If
        Next

        ' No checked button writes DBNull; otherwise the Tag text is written as a string,
        ' untrimmed.
        If strData = "~~~" Then ' then no one was checked
            drCurrentRow.Item(Me.DataField) = System.DBNull.Value
        Else
            drCurrentRow.Item(Me.DataField) = strData
        End If

    End Sub

    ''' <summary>
    ''' Finds the checked button's Tag the same way as FillDataRowField, then compares it with the
    ''' trimmed column text. No checked button is clean only against DBNull, and a checked button
    ''' against DBNull is dirty.
    ''' </summary>
    Public Overrides ReadOnly Property IsDirty(ByVal drCurrentRow As System.Data.DataRow) As Boolean
        Get
            Dim c As System.Windows.Forms.Control
            Dim rdo As System.Windows.Forms.RadioButton
            Dim strData As String = "~~~"

            For Each c In ControlToUse.Controls
                If TypeName(c) = "RadioButton" Then
                    rdo = CType(c, System.Windows.Forms.RadioButton)
                    If rdo.Checked Then
                        strData = rdo.Tag.ToString
                    End If
                End If
            Next

            If strData = "~~~" Then
                If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                    Return False
                Else
                    Return True
                End If
            Else
                If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                    If strData = "~~~" Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    If strData = Trim(drCurrentRow.Item(Me.DataField).ToString) Then
                        Return False
                    Else
                        Return True
                    End If

                End If
            End If
        End Get
    End Property
End Class

''' <summary>
''' Maps a date column to a DateTimePicker, using the picker's MinDate to represent DBNull.
''' </summary>
Public Class DatePickerField
    Inherits FieldBase

    Private ReadOnly Property ControlToUse() As System.Windows.Forms.DateTimePicker
        Get
            Return CType(MyBase.Control, System.Windows.Forms.DateTimePicker)
        End Get
    End Property
    Public Sub New(ByVal sDataField As String, _
                    ByVal ctlControl As System.Windows.Forms.Control)
        MyBase.New(sDataField, ctlControl)

    End Sub

    ''' <summary>
    ''' DBNull sets the picker to MinDate. A stored value is converted with CType to Date; it must
    ''' lie between the picker's MinDate and MaxDate, or the Value setter throws.
    ''' </summary>
    Public Overrides Sub FillControl(ByVal drCurrentRow As System.Data.DataRow)
        If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
            ControlToUse.Value = ControlToUse.MinDate
        Else
            ControlToUse.Value = CType(drCurrentRow.Item(Me.DataField), Date)
        End If
    End Sub

    ''' <summary>
    ''' A picker left at MinDate writes DBNull, or nothing if the column is already DBNull. Any
    ''' other value is written with its time part.
    ''' </summary>
    Public Overrides Sub FillDataRowField(ByVal drCurrentRow As System.Data.DataRow)
        If ControlToUse.Value = ControlToUse.MinDate Then
            If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                ' don't bother
                Exit Sub
            Else
                drCurrentRow.Item(Me.DataField) = System.DBNull.Value
            End If
        Else
            drCurrentRow.Item(Me.DataField) = ControlToUse.Value
        End If

    End Sub

    ''' <summary>
    ''' Dates are compared by ToShortDateString, so only the day counts. A row holding a date at
    ''' 09:00 and a picker on the same day at 17:30 are clean, even though FillDataRowField would
    ''' write the picker's full value.
    ''' </summary>
    Public Overrides ReadOnly Property IsDirty(ByVal drCurrentRow As System.Data.DataRow) As Boolean
        Get
            If ControlToUse.Value = ControlToUse.MinDate Then
                ' control is null
                If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                    ' both dbnull
                    Return False
                Else
                    ' control dbnull, data selected
                    Return True
                End If
            Else
                ' control is selected
                If IsDBNull(drCurrentRow.Item(Me.DataField)) Then
                    ' data dbnull

                    If ControlToUse.Value = ControlToUse.MinDate Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Dim dt As Date = CType(drCurrentRow.Item(Me.DataField), Date)
                    ' neither dbnull

                    If dt.ToShortDateString = ControlToUse.Value.ToShortDateString Then
                        Return False
                    Else
                        Return True
                    End If

                End If
            End If
        End Get

    End Property
End Class

''' <summary>
''' Carries the new overall dirty state to DirtyChanged handlers; Dirty is False until set.
''' </summary>
Public Class DirtyChangedEventArgs
    Inherits System.EventArgs

    Private m_blnDirty As Boolean
    Public Property Dirty() As Boolean
        Get
            Return m_blnDirty
        End Get
        Set(ByVal Value As Boolean)
            m_blnDirty = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
End Class
