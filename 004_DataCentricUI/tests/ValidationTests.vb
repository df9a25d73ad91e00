Imports Xunit

Public Class ValidationTests

    <Fact>
    Public Sub FailedChecksGiveTheResourceMessagesAndBlockSave()
        Using f As New BoundForm(True)
            f.TextValidator.SetRequired(f.txtName, True)
            f.TextValidator.SetDisplayName(f.txtName, "Name")
            f.TextValidator.SetRegularExpression(f.txtName, "[A-Za-z]+")
            f.TextValidator.SetDataType(f.txtAge, DataTypeConstants.Int32Type)
            f.TextValidator.SetDisplayName(f.txtAge, "Age")
            f.TextValidator.SetMinValue(f.txtAge, "18")
            f.TextValidator.SetMaxValue(f.txtAge, "120")
            f.Required.SetRequired(f.chkActive, True)
            f.Required.SetDisplayName(f.chkActive, "Active")

            Assert.Equal(0, f.Validation.InvalidCount)

            f.txtName.Text = ""
            Assert.Equal("Name is required", f.Validation.GetErrorMessage(f.txtName))
            f.txtName.Text = "R2D2"
            Assert.Equal("**Entry in textbox Name does not match the required pattern**", f.Validation.GetErrorMessage(f.txtName))
            f.txtAge.Text = "old"
            Assert.Equal("**Entry in textbox Age can't be converted to type Int32**", f.Validation.GetErrorMessage(f.txtAge))
            f.txtAge.Text = "12"
            Assert.Equal("**Entry in textbox Age is lower than the minimum value**", f.Validation.GetErrorMessage(f.txtAge))
            f.txtAge.Text = "130"
            Assert.Equal("Age is greater than the maximum value of 120", f.Validation.GetErrorMessage(f.txtAge))
            f.chkActive.CheckState = CheckState.Indeterminate
            Assert.Equal("Active must be checked or unchecked", f.Validation.GetErrorMessage(f.chkActive))

            Assert.Equal(3, f.Validation.InvalidCount)
            Dim summary As String = f.Validation.ValidationSummary
            Assert.Contains(" - **Entry in textbox Name does not match", summary)
            Assert.Contains(" - Age is greater than the maximum value of 120", summary)

            Dim message As String = f.Click("btnSave")
            Assert.Contains("Invalid data detected", message)
            Assert.Equal("Ada", f.Table.Rows(0)("Name"))
            Assert.True(f.Button("btnSave").Enabled)
        End Using
    End Sub
End Class
