Imports Xunit

Public Class ValidationTests

    <Fact>
    Public Sub FailedChecksGiveTheResourceMessagesAndBlockSave()
        Using f As New BoundForm(True)
            ' Rules are attached to each control through Set methods on the validators, which take
            ' the control and the value.
            f.TextValidator.SetRequired(f.txtName, True)
            f.TextValidator.SetDisplayName(f.txtName, "Name")
            f.TextValidator.SetRegularExpression(f.txtName, "[A-Za-z]+")
            f.TextValidator.SetDataType(f.txtAge, DataTypeConstants.Int32Type)
            f.TextValidator.SetDisplayName(f.txtAge, "Age")
            f.TextValidator.SetMinValue(f.txtAge, "18")
            f.TextValidator.SetMaxValue(f.txtAge, "120")
            f.Required.SetRequired(f.chkActive, True)
            f.Required.SetDisplayName(f.chkActive, "Active")

            ' Setting the rules alone leaves InvalidCount at 0.
            Assert.Equal(0, f.Validation.InvalidCount)

            f.txtName.Text = ""
            ' The required and maximum-value messages are built from the display name. The
            ' pattern, conversion and minimum-value messages are expected in the starred textbox
            ' wording.
            Assert.Equal("Name is required", f.Validation.GetErrorMessage(f.txtName))
            f.txtName.Text = "R2D2"
            ' "R2D2" fails "[A-Za-z]+" even though "R" alone would match an unanchored search, so
            ' the pattern must match the whole entry.
            Assert.Equal("**Entry in textbox Name does not match the required pattern**", f.Validation.GetErrorMessage(f.txtName))
            f.txtAge.Text = "old"
            ' "old" cannot be parsed as Int32, so the conversion failure is reported and the range
            ' checks are never reached.
            Assert.Equal("**Entry in textbox Age can't be converted to type Int32**", f.Validation.GetErrorMessage(f.txtAge))
            f.txtAge.Text = "12"
            Assert.Equal("**Entry in textbox Age is lower than the minimum value**", f.Validation.GetErrorMessage(f.txtAge))
            f.txtAge.Text = "130"
            ' 130 is above the maximum of 120, and the message quotes that limit.
            Assert.Equal("Age is greater than the maximum value of 120", f.Validation.GetErrorMessage(f.txtAge))
            f.chkActive.CheckState = CheckState.Indeterminate
            Assert.Equal("Active must be checked or unchecked", f.Validation.GetErrorMessage(f.chkActive))

            ' The count is 3 (txtName, txtAge, chkActive) because each control counts once and
            ' keeps only its latest failure.
            Assert.Equal(3, f.Validation.InvalidCount)
            Dim summary As String = f.Validation.ValidationSummary
            ' In the summary, each message appears on its own line, prefixed with " - ".
            Assert.Contains(" - **Entry in textbox Name does not match", summary)
            Assert.Contains(" - Age is greater than the maximum value of 120", summary)

            ' Saving with invalid data returns the warning. The first row's Name is still "Ada",
            ' so nothing was written, and the button stays enabled.
            Dim message As String = f.Click("btnSave")
            Assert.Contains("Invalid data detected", message)
            Assert.Equal("Ada", f.Table.Rows(0)("Name"))
            Assert.True(f.Button("btnSave").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub InvalidControlsSharingATabIndexAreAllListed()
        Using f As New BoundForm(True)
            f.TextValidator.SetRequired(f.txtName, True)
            f.TextValidator.SetDisplayName(f.txtName, "Name")
            f.Required.SetRequired(f.chkActive, True)
            f.Required.SetDisplayName(f.chkActive, "Active")
            ' as controls in separate containers may
            f.chkActive.TabIndex = f.txtName.TabIndex
            f.txtName.Text = ""
            f.chkActive.CheckState = CheckState.Indeterminate

            ' The order is txtName, then chkActive. The indexer returns a message by its position,
            ' and the summary joins the lines with vbCrLf.
            Assert.Equal({f.txtName, f.chkActive}, f.Validation.InvalidControls.ToArray())
            Assert.Equal({"Name is required", "Active must be checked or unchecked"}, f.Validation.InvalidMessages.ToArray())
            Assert.Equal("Active must be checked or unchecked", f.Validation(1))
            Assert.Equal(" - Name is required" & vbCrLf & " - Active must be checked or unchecked", f.Validation.ValidationSummary)
        End Using
    End Sub

    <Fact>
    Public Sub FixedControlGetsItsOwnTooltipBackAfterRepeatedFailures()
        Using f As New BoundForm(True)
            Dim tips As New ToolTip
            f.Required.TooltipProvider = tips
            f.TextValidator.TooltipProvider = tips
            f.Required.SetRequired(f.chkActive, True)
            f.TextValidator.SetRequired(f.txtName, True)
            tips.SetToolTip(f.chkActive, "Tick when active")
            tips.SetToolTip(f.txtName, "Full name")

            f.chkActive.CheckState = CheckState.Indeterminate
            f.txtName.Text = ""
            ' Two passes while the controls are failing check that the second pass does not store
            ' the error text as the control's own tooltip.
            For i As Integer = 1 To 2
                f.Required.ProcessError(f.chkActive)
                f.TextValidator.ProcessError(f.txtName)
            Next
            ' With no display name set, the message uses the control's Name.
            Assert.Equal("chkActive must be checked or unchecked", tips.GetToolTip(f.chkActive))

            f.chkActive.CheckState = CheckState.Checked
            f.txtName.Text = "Ada"
            f.Required.ProcessError(f.chkActive)
            f.TextValidator.ProcessError(f.txtName)
            ' Once the value is valid, each control gets back the tooltip it had before the
            ' failures.
            Assert.Equal("Tick when active", tips.GetToolTip(f.chkActive))
            Assert.Equal("Full name", tips.GetToolTip(f.txtName))
        End Using
    End Sub

    <Fact>
    Public Sub CustomValidationBinderExtendsTheInputControls()
        Using binder As New CustomValidationBinder, f As New BoundForm(False)
            ' CanExtend accepts TextBox, CheckBox and ComboBox input controls and rejects a
            ' Button.
            Assert.True(binder.CanExtend(f.txtName))
            Assert.True(binder.CanExtend(f.chkActive))
            Assert.True(binder.CanExtend(New ComboBox))
            Assert.False(binder.CanExtend(f.Button("btnSave")))
        End Using
    End Sub
End Class
