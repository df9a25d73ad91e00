Imports System.Configuration
Imports System.Data.SqlClient

''' <summary>
''' A contact form bound through DataCentricUI to the Contacts table of the SQL Server named in
''' App.config: the toolbar loads, moves, edits, validates and saves rows.
''' </summary>
Public Class ExampleForm
    Inherits Form

    ''' <summary>
    ''' Toolbar moves between rows, saves them and asks for new ones; Fields holds the bound
    ''' controls; Provider maps each control to its column.
    ''' </summary>
    Private WithEvents Toolbar As New DataToolbar
    Private Fields As New FieldManager
    Private Provider As New FieldManagerProvider
    Private Validation As New ValidationManager
    Private TextValidator As New TextboxValidator
    Private Required As New RequiredValidator
    Private Adapter As New SqlDataAdapter

    Private txtName As New TextBox
    Private txtAge As New TextBox
    Private txtRating As New TextBox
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
        ClientSize = New Size(460, 340)

        ' The cities table lets the list show city names while the City column stores the short
        ' codes, which fit the NVarChar(10) parameter.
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

        ' The Id label is placed without a name and named on its own below, because Place only
        ' sets a name that is not empty.
        Place(New Label With {.Text = "Id"}, lblId, 40, "")
        Place(New Label With {.Text = "Name"}, txtName, 70, "txtName")
        Place(New Label With {.Text = "Age"}, txtAge, 100, "txtAge")
        Place(New Label With {.Text = "Active"}, chkActive, 130, "chkActive")
        Place(New Label With {.Text = "City"}, cboCity, 160, "cboCity")
        Place(New Label With {.Text = "Joined"}, dtpJoined, 190, "dtpJoined")
        Place(New Label With {.Text = "Level"}, pnlLevel, 220, "pnlLevel")
        Place(New Label With {.Text = "Rating"}, txtRating, 250, "txtRating")
        lblId.Name = "lblId"
        ' Three states add Indeterminate to checked and unchecked; the Required rule below applies
        ' to this box.
        chkActive.ThreeState = True
        pnlLevel.Size = New Size(240, 26)
        For Each level As String In New String() {"A", "B", "C"}
            ' Each button's Left comes from its letter: Asc("A") - 65 = 0, so A sits at 0, B at 70
            ' and C at 140. Tag carries the value that goes into Level.
            pnlLevel.Controls.Add(New RadioButton With {.Name = "rdo" & level, .Text = level, .Tag = level, .Width = 60, .Left = (Asc(level) - 65) * 70})
        Next

        ' Each call binds a control to a column name. The Level panel is bound as a whole, and its
        ' radio buttons supply the value through their Tag.
        Provider.SetDataField(lblId, "Id")
        Provider.SetDataField(txtName, "Name")
        Provider.SetDataField(txtAge, "Age")
        Provider.SetDataField(chkActive, "Active")
        Provider.SetDataField(cboCity, "City")
        Provider.SetDataField(dtpJoined, "Joined")
        Provider.SetDataField(pnlLevel, "Level")
        Provider.SetDataField(txtRating, "Rating")

        ' The rules are: Name is required and matches letters and spaces, Age must be an integer
        ' from 18 to 120, and Rating must be a double.
        TextValidator.SetRequired(txtName, True)
        TextValidator.SetDisplayName(txtName, "Name")
        TextValidator.SetRegularExpression(txtName, "[A-Za-z ]+")
        TextValidator.SetDataType(txtAge, DataTypeConstants.Int32Type)
        TextValidator.SetDisplayName(txtAge, "Age")
        TextValidator.SetMinValue(txtAge, "18")
        TextValidator.SetMaxValue(txtAge, "120")
        TextValidator.SetDataType(txtRating, DataTypeConstants.DoubleType)
        TextValidator.SetDisplayName(txtRating, "Rating")
        TextValidator.ErrorProvider = New ErrorProvider
        ' Active is checked by the separate RequiredValidator, since it is a check box and not a
        ' text box.
        Required.SetRequired(chkActive, True)
        Required.SetDisplayName(chkActive, "Active")
        Validation.TextboxValidator = TextValidator
        Validation.RequiredValidator = Required

        lblSummary.SetBounds(10, 280, 440, 55)
        lblSummary.ForeColor = Color.DarkRed
        Controls.Add(lblSummary)
        Controls.Add(Toolbar)

        ' Registers the form's bound controls through Provider once all of them are added; Toolbar
        ' then works through Fields and Validation.
        Fields.AddContainer(Me, Provider)
        Toolbar.FieldManager = Fields
        Toolbar.ValidationManager = Validation

        Dim connection As New SqlConnection(ConfigurationManager.ConnectionStrings("Contacts").ConnectionString)
        ' The selected columns match the bound fields, and ORDER BY Id fixes the record order the
        ' toolbar steps through.
        Adapter.SelectCommand = New SqlCommand("SELECT Id, Name, Age, Active, City, Joined, Level, Rating FROM Contacts ORDER BY Id", connection)
        Adapter.UpdateCommand = New SqlCommand("UPDATE Contacts SET Name = @Name, Age = @Age, Active = @Active, City = @City, Joined = @Joined, Level = @Level, Rating = @Rating WHERE Id = @Id", connection)
        Adapter.InsertCommand = New SqlCommand("INSERT INTO Contacts (Id, Name, Age, Active, City, Joined, Level, Rating) VALUES (@Id, @Name, @Age, @Active, @City, @Joined, @Level, @Rating)", connection)
        ' Update and insert share one parameter set; each parameter names its source column so the
        ' adapter fills it from the row, and @Id also keys the UPDATE.
        For Each command As SqlCommand In New SqlCommand() {Adapter.UpdateCommand, Adapter.InsertCommand}
            command.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 50, "Name")
            command.Parameters.Add("@Age", SqlDbType.Int, 0, "Age")
            command.Parameters.Add("@Active", SqlDbType.Bit, 0, "Active")
            command.Parameters.Add("@City", SqlDbType.NVarChar, 10, "City")
            command.Parameters.Add("@Joined", SqlDbType.DateTime, 0, "Joined")
            command.Parameters.Add("@Level", SqlDbType.NVarChar, 1, "Level")
            command.Parameters.Add("@Rating", SqlDbType.Float, 0, "Rating")
        Next
        Toolbar.SQLDataAdapter = Adapter
        ' Fills the table through the adapter and shows the first row.
        Toolbar.LoadData()
    End Sub

    Private Sub Place(ByVal caption As Label, ByVal ctl As Control, ByVal top As Integer, ByVal name As String)
        caption.SetBounds(10, top + 3, 60, 20)
        ctl.Location = New Point(80, top)
        If name <> "" Then ctl.Name = name
        ' Narrow controls are widened to 180 pixels; wider ones keep their size.
        If ctl.Width < 180 Then ctl.Width = 180
        Controls.Add(caption)
        Controls.Add(ctl)
    End Sub

    ''' <summary>
    ''' Writes what the toolbar's Save and New put into the table back to the database.
    ''' </summary>
    Private Sub Toolbar_ActionFinished(ByVal sender As Object, ByVal e As EventArgs) Handles Toolbar.ActionFinished
        ' Shows the messages from the last validation, then writes the table's changes through the
        ' adapter.
        lblSummary.Text = Validation.ValidationSummary
        Toolbar.SaveData()
    End Sub

    Private Sub Toolbar_NewRowRequested(ByVal sender As Object, ByVal e As NewRowEventArgs) Handles Toolbar.NewRowRequested
        ' The next Id is one above the highest in the table; for Ids 1, 2 and 5 it gives 6.
        e.NewRow("Id") = CInt(Fields.DataTable.Compute("MAX(Id)", "")) + 1
        e.NewRow("Name") = "New contact"
        ' The new row starts with Active set to False.
        e.NewRow("Active") = False
    End Sub
End Class
