Imports System.Data.SqlClient
Imports Xunit

''' <summary>
''' DataToolbar.LoadData and SaveData through a SqlDataAdapter on the SQL Server stand-in.
''' </summary>
Public Class DataToolbarSqlTests
    Implements IDisposable

    ''' <summary>
    ''' Two rows: Ada has a Score of 4.5 and Alan's Score is NULL, so both a value and DBNull can be
    ''' checked.
    ''' </summary>
    Private Const Script As String =
        "CREATE TABLE People (Id int PRIMARY KEY, Name nvarchar(50), Age int, Active bit, Level nvarchar(1), Joined datetime, Score float);" &
        "INSERT INTO People VALUES (1, 'Ada', 36, 1, 'A', '1815-12-10 00:00:00', 4.5);" &
        "INSERT INTO People VALUES (2, 'Alan', 41, 0, 'B', '1912-06-23 00:00:00', NULL);"

    ''' <summary>
    ''' Each test creates its own server from the script, and Dispose closes the connection before
    ''' the server.
    ''' </summary>
    Private ReadOnly Server As New SqlServerStandIn(Script)
    Private ReadOnly Connection As New SqlConnection(Server.ConnectionString)

    Public Sub Dispose() Implements IDisposable.Dispose
        Connection.Dispose()
        Server.Dispose()
    End Sub

    Private Function Adapter() As SqlDataAdapter
        ' Joined and Score are read but never written, because the update and insert set only Id,
        ' Name, Age, Active and Level.
        Dim a As New SqlDataAdapter("SELECT Id, Name, Age, Active, Level, Joined, Score FROM People ORDER BY Id", Connection)
        a.UpdateCommand = New SqlCommand("UPDATE People SET Name = @Name, Age = @Age, Active = @Active, Level = @Level WHERE Id = @Id", Connection)
        a.InsertCommand = New SqlCommand("INSERT INTO People (Id, Name, Age, Active, Level) VALUES (@Id, @Name, @Age, @Active, @Level)", Connection)
        For Each command As SqlCommand In New SqlCommand() {a.UpdateCommand, a.InsertCommand}
            command.Parameters.Add("@Id", SqlDbType.Int, 0, "Id")
            command.Parameters.Add("@Name", SqlDbType.NVarChar, 50, "Name")
            command.Parameters.Add("@Age", SqlDbType.Int, 0, "Age")
            command.Parameters.Add("@Active", SqlDbType.Bit, 0, "Active")
            command.Parameters.Add("@Level", SqlDbType.NVarChar, 1, "Level")
        Next
        Return a
    End Function

    ''' <summary>
    ''' Reads through a separate connection so it sees what SaveData wrote. It returns Nothing when
    ''' no row has the Id, otherwise the five values in column order.
    ''' </summary>
    Private Function Stored(ByVal id As Integer) As Object()
        Using c As New SqlConnection(Server.ConnectionString)
            c.Open()
            Dim command As New SqlCommand("SELECT Name, Age, Active, Level, Joined FROM People WHERE Id = @Id", c)
            command.Parameters.Add("@Id", SqlDbType.Int).Value = id
            Using reader As SqlDataReader = command.ExecuteReader()
                If Not reader.Read() Then Return Nothing
                Dim values(4) As Object
                reader.GetValues(values)
                Return values
            End Using
        End Using
    End Function

    <Fact>
    Public Sub LoadDataShowsTheFirstRowAndCountsTheTable()
        Using f As New BoundForm(False)
            f.Toolbar.SQLDataAdapter = Adapter()
            f.Toolbar.LoadData()
            ' LoadData fills the table and shows row 1 of the two rows.
            Assert.Equal("1 of 2", f.RecordLabel)
            Assert.Equal("Ada", f.txtName.Text)
            Assert.Equal("36", f.txtAge.Text)
            Assert.Equal(CheckState.Checked, f.chkActive.CheckState)
            Assert.True(f.rdoA.Checked)
            ' Columns with no bound control stay in the table, and NULL arrives as DBNull.Value.
            Assert.Equal(New Date(1815, 12, 10), f.Fields.DataTable.Rows(0)("Joined"))
            Assert.Equal(4.5, f.Fields.DataTable.Rows(0)("Score"))
            Assert.Equal(DBNull.Value, f.Fields.DataTable.Rows(1)("Score"))
        End Using
    End Sub

    <Fact>
    Public Sub SaveDataWritesEditsAndNewRowsToTheDatabase()
        Using f As New BoundForm(False)
            f.Toolbar.SQLDataAdapter = Adapter()
            f.Toolbar.LoadData()
            f.txtName.Text = "Augusta"
            f.rdoB.PerformClick()
            ' The Save button copies the controls into the table row; SaveData then sends the
            ' change to the database, and both steps are needed.
            f.Click("btnSave")
            f.Toolbar.SaveData()
            ' Joined is unchanged because the update leaves it out.
            Assert.Equal({"Augusta", 36, True, "B", New Date(1815, 12, 10)}, Stored(1))

            ' The handler supplies the key and Active for the new row, since neither has a control
            ' that sets it here.
            AddHandler f.Toolbar.NewRowRequested, Sub(s, e)
                                                      e.NewRow("Id") = 3
                                                      e.NewRow("Active") = False
                                                  End Sub
            f.Click("btnNew")
            f.txtName.Text = "Grace"
            f.txtAge.Text = "85"
            f.rdoA.PerformClick()
            f.Click("btnSave")
            f.Toolbar.SaveData()
            ' Joined is DBNull because the insert does not include it.
            Assert.Equal({"Grace", 85, False, "A", DBNull.Value}, Stored(3))
        End Using
    End Sub

    <Fact>
    Public Sub LoadAndSaveNeedAnAdapterAndLoadedData()
        Using f As New BoundForm(False)
            ' LoadData checks for an adapter first; with one assigned, SaveData still refuses
            ' until LoadData has run.
            Assert.Equal("No SQLDataAdapter configured - LoadData cannot be accessed.", Assert.Throws(Of InvalidOperationException)(Sub() f.Toolbar.LoadData()).Message)
            f.Toolbar.SQLDataAdapter = Adapter()
            Assert.Equal("Cannot save data because LoadData has not been run.", Assert.Throws(Of InvalidOperationException)(Sub() f.Toolbar.SaveData()).Message)
        End Using
    End Sub
End Class
