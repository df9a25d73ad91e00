''' <summary>
''' A contact form bound to a DataTable through DataCentricUI: the toolbar moves, edits, validates
''' and saves rows.
''' </summary>
Public Class ExampleForm
    Inherits Form

    Private WithEvents Toolbar As New DataToolbar
    Private Fields As New FieldManager
    Private Provider As New FieldManagerProvider
    Private Validation As New ValidationManager
    Private TextValidator As New TextboxValidator
    Private Required As New RequiredValidator
    Private Contacts As New DataTable("Contacts")

    Private txtName As New TextBox
    Private txtAge As New TextBox
    Private lblId As New Label
    Private chkActive As New CheckBox
    Private cboCity As New ComboBox
    Private dtpJoined As New DateTimePicker
    Private pnlLevel As New Panel
    Private lblSummary As New Label

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New ExampleForm)
    End Sub

    Public Sub New()
        Text = "DataCentricUI example"
        ClientSize = New Size(460, 330)

        Contacts.Columns.Add("Id", GetType(Integer))
        Contacts.Columns.Add("Name", GetType(String))
        Contacts.Columns.Add("Age", GetType(Integer))
        Contacts.Columns.Add("Active", GetType(Boolean))
        Contacts.Columns.Add("City", GetType(String))
        Contacts.Columns.Add("Joined", GetType(Date))
        Contacts.Columns.Add("Level", GetType(String))
        Contacts.Rows.Add(1, "Ada Byron", 36, True, "LDN", #12/10/1815#, "B")
        Contacts.Rows.Add(2, "Alan Turing", 41, False, "MAN", #6/23/1912#, "A")
        Contacts.Rows.Add(3, "Grace Hopper", 85, True, "NYC", #12/9/1906#, "C")

        Dim cities As New DataTable
        cities.Columns.Add("Code", GetType(String))
        cities.Columns.Add("Name", GetType(String))
        cities.Rows.Add("LDN", "London")
        cities.Rows.Add("MAN", "Manchester")
        cities.Rows.Add("NYC", "New York")
        cboCity.DropDownStyle = ComboBoxStyle.DropDownList
        cboCity.DataSource = cities
        cboCity.DisplayMember = "Name"
        cboCity.ValueMember = "Code"

        Place(New Label With {.Text = "Id"}, lblId, 40, "")
        Place(New Label With {.Text = "Name"}, txtName, 70, "txtName")
        Place(New Label With {.Text = "Age"}, txtAge, 100, "txtAge")
        Place(New Label With {.Text = "Active"}, chkActive, 130, "chkActive")
        Place(New Label With {.Text = "City"}, cboCity, 160, "cboCity")
        Place(New Label With {.Text = "Joined"}, dtpJoined, 190, "dtpJoined")
        Place(New Label With {.Text = "Level"}, pnlLevel, 220, "pnlLevel")
        lblId.Name = "lblId"
        chkActive.ThreeState = True
        pnlLevel.Size = New Size(240, 26)
        For Each level As String In New String() {"A", "B", "C"}
            pnlLevel.Controls.Add(New RadioButton With {.Name = "rdo" & level, .Text = level, .Tag = level, .Width = 60, .Left = (Asc(level) - 65) * 70})
        Next

        Provider.SetDataField(lblId, "Id")
        Provider.SetDataField(txtName, "Name")
        Provider.SetDataField(txtAge, "Age")
        Provider.SetDataField(chkActive, "Active")
        Provider.SetDataField(cboCity, "City")
        Provider.SetDataField(dtpJoined, "Joined")
        Provider.SetDataField(pnlLevel, "Level")

        TextValidator.SetRequired(txtName, True)
        TextValidator.SetDisplayName(txtName, "Name")
        TextValidator.SetRegularExpression(txtName, "[A-Za-z ]+")
        TextValidator.SetDataType(txtAge, DataTypeConstants.Int32Type)
        TextValidator.SetDisplayName(txtAge, "Age")
        TextValidator.SetMinValue(txtAge, "18")
        TextValidator.SetMaxValue(txtAge, "120")
        TextValidator.ErrorProvider = New ErrorProvider
        Required.SetRequired(chkActive, True)
        Required.SetDisplayName(chkActive, "Active")
        Validation.TextboxValidator = TextValidator
        Validation.RequiredValidator = Required

        lblSummary.SetBounds(10, 255, 440, 70)
        lblSummary.ForeColor = Color.DarkRed
        Controls.Add(lblSummary)
        Controls.Add(Toolbar)

        Fields.AddContainer(Me, Provider)
        Toolbar.FieldManager = Fields
        Toolbar.ValidationManager = Validation
        Fields.DataTable = Contacts
        Fields.FillControls()
    End Sub

    Private Sub Place(ByVal caption As Label, ByVal ctl As Control, ByVal top As Integer, ByVal name As String)
        caption.SetBounds(10, top + 3, 60, 20)
        ctl.Location = New Point(80, top)
        If name <> "" Then ctl.Name = name
        If ctl.Width < 180 Then ctl.Width = 180
        Controls.Add(caption)
        Controls.Add(ctl)
    End Sub

    Private Sub Toolbar_ActionFinished(ByVal sender As Object, ByVal e As EventArgs) Handles Toolbar.ActionFinished
        lblSummary.Text = Validation.ValidationSummary
    End Sub

    Private Sub Toolbar_NewRowRequested(ByVal sender As Object, ByVal e As NewRowEventArgs) Handles Toolbar.NewRowRequested
        e.NewRow("Id") = Contacts.Rows.Count + 1
        e.NewRow("Name") = "New contact"
        e.NewRow("Active") = False
    End Sub
End Class
