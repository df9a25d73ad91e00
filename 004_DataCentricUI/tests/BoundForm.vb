<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A shown form whose controls are bound through a FieldManagerProvider and a DataToolbar, as a
''' caller of the part builds it.
''' </summary>
Public Class BoundForm
    Inherits Form

    ''' <summary>
    ''' Mirrors the caller's wiring: a toolbar, a field manager, a provider, and validators joined
    ''' by a ValidationManager.
    ''' </summary>
    Public ReadOnly Toolbar As New DataToolbar
    Public ReadOnly Fields As New FieldManager
    Public ReadOnly Provider As New FieldManagerProvider
    Public ReadOnly Validation As New ValidationManager
    Public ReadOnly TextValidator As New TextboxValidator
    Public ReadOnly Required As New RequiredValidator
    Public ReadOnly Table As New DataTable

    ''' <summary>
    ''' Each control gets its own Top so they do not overlap. Names matter because the validation
    ''' prompt and Find work by name.
    ''' </summary>
    Public ReadOnly txtName As New TextBox With {.Name = "txtName", .Top = 40}
    Public ReadOnly txtAge As New TextBox With {.Name = "txtAge", .Top = 70}
    Public ReadOnly chkActive As New CheckBox With {.Name = "chkActive", .Top = 100, .ThreeState = True}
    Public ReadOnly pnlLevel As New Panel With {.Name = "pnlLevel", .Top = 130, .Height = 30, .Width = 250}
    ''' <summary>
    ''' The radio buttons' Tag values are what the Level column receives.
    ''' </summary>
    Public ReadOnly rdoA As New RadioButton With {.Name = "rdoA", .Tag = "A", .Left = 0, .Width = 60}
    Public ReadOnly rdoB As New RadioButton With {.Name = "rdoB", .Tag = "B", .Left = 70, .Width = 60}
    Public ReadOnly dtpJoined As New DateTimePicker With {.Name = "dtpJoined", .Top = 170}

    ''' <summary>
    ''' With rows, three rows are bound at once; without them, Fields has no table, so a test can
    ''' load one through an adapter or assign Table itself.
    ''' </summary>
    Public Sub New(ByVal withRows As Boolean)
        Table.Columns.Add("Name", GetType(String))
        Table.Columns.Add("Age", GetType(Integer))
        Table.Columns.Add("Active", GetType(Boolean))
        Table.Columns.Add("Level", GetType(String))
        Table.Columns.Add("Joined", GetType(Date))
        If withRows Then
            Table.Rows.Add("Ada", 36, True, "A", New Date(1815, 12, 10))
            Table.Rows.Add("Alan", 41, False, "B", New Date(1912, 6, 23))
            Table.Rows.Add("Grace", 85, True, "A", New Date(1906, 12, 9))
        End If

        pnlLevel.Controls.Add(rdoA)
        pnlLevel.Controls.Add(rdoB)
        Controls.AddRange(New Control() {txtName, txtAge, chkActive, pnlLevel, dtpJoined, Toolbar})
        Provider.SetDataField(txtName, "Name")
        Provider.SetDataField(txtAge, "Age")
        Provider.SetDataField(chkActive, "Active")
        Provider.SetDataField(pnlLevel, "Level")
        Provider.SetDataField(dtpJoined, "Joined")
        Validation.TextboxValidator = TextValidator
        Validation.RequiredValidator = Required

        ' AddContainer runs after every SetDataField call, so every binding is in place when the
        ' form is registered.
        Fields.AddContainer(Me, Provider)
        Toolbar.FieldManager = Fields
        Toolbar.ValidationManager = Validation
        If withRows Then
            ' Assigning the table and filling the controls shows row 1, so a test starts at "1 of
            ' 3".
            Fields.DataTable = Table
            Fields.FillControls()
        End If
        Show()
        Application.DoEvents()
    End Sub

    Public Function Button(ByVal name As String) As Button
        ' Find searches nested controls too; indexing (0) throws if no button has that name.
        Return CType(Toolbar.Controls.Find(name, True)(0), Button)
    End Function

    Public ReadOnly Property RecordLabel() As String
        Get
            ' The label reads "n of m", the current row and the row count.
            Return Toolbar.Controls.Find("lblRecordNumber", True)(0).Text
        End Get
    End Property

    ''' <summary>
    ''' Clicks a toolbar button; a message box it opens is answered with the named button and its
    ''' text returned.
    ''' </summary>
    Public Function Click(ByVal name As String, Optional ByVal answer As String = "OK") As String
        Dim message As String = Nothing
        ' PerformClick does not return while a modal message box is open, so this timer, ticking
        ' every 100 ms inside the box's loop, finds and answers the box.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If f.GetType().Name = "MessageBoxForm" Then
                                           timer.Stop()
                                           ' Mono's message box draws its text from this field
                                           message = CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                                           For Each c As Control In f.Controls
                                               ' Clicks the button whose text equals answer. If
                                               ' none matches, the box stays open.
                                               If TypeOf c Is Button AndAlso c.Text = answer Then
                                                   CType(c, Button).PerformClick()
                                                   Return
                                               End If
                                           Next
                                           Return
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Button(name).PerformClick()
        ' Once the click returns, the timer is stopped and pending messages are pumped. message
        ' stays Nothing if no box appeared.
        timer.Stop()
        Application.DoEvents()
        Return message
    End Function
End Class
