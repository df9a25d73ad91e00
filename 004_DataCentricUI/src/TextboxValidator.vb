Imports System.ComponentModel
Imports System.Resources
Imports System.Text.RegularExpressions

'**************************************************************************
'TextboxValidator
'   Supports validation a textbox's value as match to numeric data types
'   with ranges and precision (count of decimal places).
'
'Windows Classes:
'   TextBox
'**************************************************************************
<ProvideProperty("RegularExpression", GetType(Control)), _
ProvideProperty("MinValue", GetType(Control)), _
ProvideProperty("MaxValue", GetType(Control)), _
ProvideProperty("DataType", GetType(Control)), _
ProvideProperty("Required", GetType(Control)), _
ProvideProperty("DisplayName", GetType(Control)), _
ProvideProperty("CustomValidationEnabled", GetType(Control))> _
Public Class TextboxValidator
    Inherits ValidatorBase
    Implements IExtenderProvider

    Private _resourceManager As ResourceManager

    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component designer.
        InitializeComponent()
        _resourceManager = New ResourceManager("DataCentricUI.DataCentricUI", Me.GetType().Assembly)
        _resourceManager.IgnoreCase = True

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Dim ctrl As Control
            For Each ctrl In ctrlProvidedProperties.Keys
                RemoveHandler ctrl.Validating, AddressOf ValidatingHandler
                RemoveHandler ctrl.KeyUp, AddressOf CheckOnKeystrokeHandler
                RemoveHandler ctrl.KeyPress, AddressOf DecimalKeyPressHandler
                RemoveHandler ctrl.KeyPress, AddressOf IntegerKeyPressHandler
            Next
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Component Designer generated code "

    'Required by the Component Designer 
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container

    End Sub

#End Region

#Region "Provider properties"
    ''' <summary>
    ''' Only TextBox and classes derived from it get these properties.
    ''' </summary>
    Public Function CanExtend(ByVal extendee As Object) As Boolean Implements System.ComponentModel.IExtenderProvider.CanExtend
        If TypeOf extendee Is TextBox Then Return True
        Return False
    End Function

    '**************************Get message for selected control
    'GetErrorMessage
    '   Class uses this function to check a given control to see if there's
    '   a validation error.  If so, it returns the error message for the control.
    'Arguments:
    '   ctrl as Control     The control to validate.
    'Returns: String.  Error message (null or String.Empty if no error).
    Public Overrides Function GetErrorMessage(ByVal ctrl As System.Windows.Forms.Control) As String

        ' Indexed by vp.DataType, so the order must follow the numeric values of
        ' DataTypeConstants. Static keeps one array per validator instance instead of rebuilding
        ' it on every call.
        Static validationTypes() As Type = {GetType(String), _
                                            GetType(Byte), _
                                            GetType(Short), _
                                            GetType(Integer), _
                                            GetType(Long), _
                                            GetType(Single), _
                                            GetType(Double), _
                                            GetType(Decimal), _
                                            GetType(Date)}

        'Read each provided property from hash table
        Dim vp As TextboxValidatorProvidedProperties
        ' ctrl must already be registered by a setter; otherwise vp is Nothing and the next read
        ' throws.
        vp = CType(ctrlProvidedProperties(ctrl), TextboxValidatorProvidedProperties)

        'If empty DisplayName, change to name of control
        Dim sName As String
        If vp.DisplayName = String.Empty Then
            sName = ctrl.Name
        Else
            sName = vp.DisplayName
        End If

        'Check for empty string value
        Dim sValue As String = ctrl.Text
        ' Empty text gets only the Required check. Type, pattern, range and custom validation are
        ' all skipped, so an empty optional box is always valid.
        If sValue.Length = 0 Then

            'Required?
            If vp.Required Then Return sName & _resourceManager.GetString("isRequired")

            Return String.Empty

        End If

        'Get type to validate input value as
        Dim typ As Type = validationTypes(vp.DataType)

        'Error message from data type check
        Dim sError As String

        'Check to see if value is valid per data type
        Dim newVal As Object
        ' Convert.ChangeType parses with the current culture. Format and overflow failures both
        ' land in the Catch. For example, "300" with ByteType gives the "can't be converted"
        ' message.
        Try
            'This will throw an exception if sValue can't be converted to type typ.
            newVal = Convert.ChangeType(sValue, typ)
            'Integer types: reject fractional values
            Select Case vp.DataType
                Case DataTypeConstants.Int16Type, DataTypeConstants.Int32Type, DataTypeConstants.Int64Type, DataTypeConstants.ByteType
                    If CDec(sValue) <> CDec(CLng(sValue)) Then
                        sError = _resourceManager.GetString("nofractional") & sName & "**"
                    End If
            End Select
        Catch ex As Exception
            'Type couldn't be converted.
            sError = "**Entry in textbox " & sName & " can't be converted to type " & typ.Name & "**"
        End Try

        ' Any message from the type check ends validation, so later checks only see text that
        ' converts.
        If Not sError Is Nothing Then Return sError


        'Check regular expression
        If vp.RegularExpression.Length > 0 Then
            ' The anchors make the pattern match the whole text. With "\d{3}", "123" passes but
            ' "1234" fails.
            Dim sPattern As String = "^" & vp.RegularExpression & "$"

            If Not Regex.IsMatch(sValue, sPattern) Then
                Return _resourceManager.GetString("EntryInTextbox") & sName & _resourceManager.GetString("DoesNotMatch")
            End If
        End If


        'Make sure min value is ok
        If vp.MinValue.Length > 0 Then
            ' Both sides are converted to the data type and compared late-bound, so StringType
            ' compares as text. With MinValue "9", the entry "10" is too low. MinValue must
            ' convert to the type, because this call is outside the Try.
            If Convert.ChangeType(sValue, typ) < Convert.ChangeType(vp.MinValue, typ) Then
                Return _resourceManager.GetString("EntryInTextbox") & sName & _resourceManager.GetString("TooLow")
            End If
        End If

        'Make sure max value is ok
        If vp.MaxValue.Length > 0 Then
            ' Same rules as MinValue. The message ends with the configured MaxValue text.
            If Convert.ChangeType(sValue, typ) > Convert.ChangeType(vp.MaxValue, typ) Then
                Return sName & _resourceManager.GetString("GreaterThanMax") & vp.MaxValue
            End If
        End If

        'All other validations pass, now do custom validation if enabled and handler exists
        If Not (CustomValidator Is Nothing) AndAlso vp.CustomValidationEnabled Then Return CustomValidate(ctrl)
        ' Custom validation runs last, and only when every built-in check has passed. Its result
        ' is returned as is.
        Return String.Empty

    End Function

    'Create/add entry under associated control in hash table
    '   -returns associated properties class
    'Arguments
    '   ctrl as Control         control to add entry for.
    'Returns: TextboxValidatorProvidedProperties    provided properties class
    Private Function GetAddControl(ByVal ctrl As Control) As TextboxValidatorProvidedProperties

        'Create/add entry under associated control in hash table
        If ctrlProvidedProperties.Contains(ctrl) Then

            Return CType(ctrlProvidedProperties(ctrl), TextboxValidatorProvidedProperties)

        Else
            Dim vpNew As New TextboxValidatorProvidedProperties
            ctrlProvidedProperties.Add(ctrl, vpNew)

            AddHandler ctrl.Validating, AddressOf Me.ValidatingHandler
            AddHandler ctrl.KeyUp, AddressOf Me.CheckOnKeystrokeHandler

            Return vpNew
        End If

    End Function

#Region "CustomValidationEnabled"
    Public Function GetCustomValidationEnabled(ByVal ctrl As Control) As Boolean
        If ctrlProvidedProperties.Contains(ctrl) Then
            Return CType(ctrlProvidedProperties(ctrl), TextboxValidatorProvidedProperties).CustomValidationEnabled
        Else
            Return True
        End If
    End Function

    Public Sub SetCustomValidationEnabled(ByVal ctrl As Control, ByVal value As Boolean)
        GetAddControl(ctrl).CustomValidationEnabled = value
    End Sub
#End Region

#Region "DataType"
    Public Function GetDataType(ByVal ctrl As Control) As DataTypeConstants
        If ctrlProvidedProperties.Contains(ctrl) Then
            Return CType(ctrlProvidedProperties(ctrl), TextboxValidatorProvidedProperties).DataType
        Else
            ' Unregistered controls report StringType.
            Return DataTypeConstants.StringType
        End If
    End Function

    ''' <summary>
    ''' Only the types listed below get a key filter. String, Byte and every other type are checked
    ''' only by GetErrorMessage.
    ''' </summary>
    Public Sub SetDataType(ByVal ctrl As Control, ByVal value As DataTypeConstants)
        GetAddControl(ctrl).DataType = value

        'Add mask input for control, in place of the one for an earlier type:
        RemoveHandler ctrl.KeyPress, AddressOf Me.DecimalKeyPressHandler
        RemoveHandler ctrl.KeyPress, AddressOf Me.IntegerKeyPressHandler
        Select Case value
            Case DataTypeConstants.SingleType, DataTypeConstants.DoubleType, DataTypeConstants.DecimalType
                AddHandler ctrl.KeyPress, AddressOf Me.DecimalKeyPressHandler
            Case DataTypeConstants.Int16Type, DataTypeConstants.Int32Type, DataTypeConstants.Int64Type
                AddHandler ctrl.KeyPress, AddressOf Me.IntegerKeyPressHandler
        End Select

    End Sub
#End Region

#Region "RegularExpression"
    Function GetRegularExpression(ByVal ctrl As Control) As String
        If ctrlProvidedProperties.Contains(ctrl) Then
            Return CType(ctrlProvidedProperties(ctrl), TextboxValidatorProvidedProperties).RegularExpression
        Else
            Return String.Empty
        End If
    End Function

    Sub SetRegularExpression(ByVal ctrl As Control, ByVal value As String)

        If value Is Nothing Then value = ""
        GetAddControl(ctrl).RegularExpression = value
    End Sub
#End Region

#Region "MinValue"
    Public Function GetMinValue(ByVal ctrl As Control) As String
        If ctrlProvidedProperties.Contains(ctrl) Then
            Return CType(ctrlProvidedProperties(ctrl), TextboxValidatorProvidedProperties).MinValue
        Else
            Return String.Empty
        End If
    End Function

    Public Sub SetMinValue(ByVal ctrl As Control, ByVal value As String)

        If value Is Nothing Then value = String.Empty

        GetAddControl(ctrl).MinValue = value
    End Sub
#End Region

#Region "MaxValue"
    Public Function GetMaxValue(ByVal ctrl As Object) As String
        If ctrlProvidedProperties.Contains(ctrl) Then
            Return CType(ctrlProvidedProperties(ctrl), TextboxValidatorProvidedProperties).MaxValue
        Else
            Return String.Empty
        End If
    End Function

    Public Sub SetMaxValue(ByVal ctrl As Control, ByVal value As String)

        If value Is Nothing Then value = String.Empty

        GetAddControl(ctrl).MaxValue = value
    End Sub
#End Region

#Region "Required"
    Public Function GetRequired(ByVal ctrl As Control) As Boolean
        Return (ctrlProvidedProperties.Contains(ctrl) AndAlso CType(ctrlProvidedProperties(ctrl), TextboxValidatorProvidedProperties).Required)
    End Function

    Public Sub SetRequired(ByVal ctrl As Control, ByVal value As Boolean)
        GetAddControl(ctrl).Required = value
    End Sub
#End Region

#Region "DisplayName"
    Public Function GetDisplayName(ByVal ctrl As Control) As String
        If ctrlProvidedProperties.Contains(ctrl) Then
            Return CType(ctrlProvidedProperties(ctrl), TextboxValidatorProvidedProperties).DisplayName
        Else
            Return String.Empty
        End If
    End Function

    Public Sub SetDisplayName(ByVal ctrl As Control, ByVal value As String)

        If value Is Nothing Then value = String.Empty

        GetAddControl(ctrl).DisplayName = value
    End Sub
#End Region
#End Region

    Private Sub ValidatingHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If Not Enabled Then Exit Sub
        If FormIsClosing() Then Exit Sub
        Dim ctrl As Control = CType(sender, Control)
        ProcessError(ctrl)
    End Sub

    Private Sub CheckOnKeystrokeHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If Not Enabled Then Exit Sub
        If FormIsClosing() Then Exit Sub
        Dim ctrl As Control = CType(sender, Control)
        ProcessError(ctrl)
    End Sub


    ''' <summary>
    ''' Digits always pass. A "-" is allowed only at the start and only once. Enter, line feed, Tab,
    ''' Backspace and Ctrl+V/X/C pass through, and every other key is dropped by setting Handled.
    ''' Pasted text isn't filtered here and is checked on KeyUp instead.
    ''' </summary>
    Private Sub IntegerKeyPressHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'If e isn't a number or '-' at beginning of a text string, don't process it
        If Char.IsDigit(e.KeyChar) Then Exit Sub

        Dim tb As TextBox = CType(sender, TextBox)

        Select Case e.KeyChar.ToString

            Case "-"
                ' SelectionStart is the caret position, so the minus must be typed at position 0.
                If tb.SelectionStart <> 0 Then GoTo Reject
                ' The whole text is searched, so a second minus is refused even when the first one
                ' is selected for replacement.
                If InStr(tb.Text, "-") <> 0 Then GoTo Reject

            Case ChrW(Keys.Enter)

            Case vbLf

            Case ChrW(Keys.Tab)

            Case ChrW(Keys.Back)

            Case ChrW(22) 'Ctrl+V

            Case ChrW(24) 'Ctrl+X

            Case ChrW(3) 'Ctrl+C
            Case Else : e.Handled = True

        End Select

        Exit Sub

Reject:
        e.Handled = True

    End Sub

    ''' <summary>
    ''' Same rules as the integer filter, plus one "." anywhere in the text.
    ''' </summary>
    Private Sub DecimalKeyPressHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        'If e isn't a number or '.', '-' at beginning of a text string, don't process it
        If Char.IsDigit(e.KeyChar) Then Exit Sub

        Dim tb As TextBox = CType(sender, TextBox)

        Select Case e.KeyChar.ToString
            Case "-"
                If tb.SelectionStart <> 0 Then GoTo Reject
                If InStr(tb.Text, "-") <> 0 Then GoTo Reject
            Case "."
                ' Only "." is accepted as the separator key, while GetErrorMessage parses with the
                ' current culture.
                If InStr(tb.Text, ".") <> 0 Then GoTo Reject
            Case ChrW(Keys.Enter)
            Case vbLf
            Case ChrW(Keys.Tab)
            Case ChrW(Keys.Back)
            Case ChrW(22) 'Ctrl+V
            Case ChrW(24) 'Ctrl+X
            Case ChrW(3) 'Ctrl+C
            Case Else : e.Handled = True
        End Select

        Exit Sub

Reject:
        e.Handled = True
    End Sub


    ''' <summary>
    ''' ctrl must be registered. When there is no error, the saved normal colour is always reapplied
    ''' and replaces whatever BackColor the control has.
    ''' </summary>
    Public Overrides Sub ProcessError(ByVal ctrl As Control)

        'Turn red if error
        Dim vp As TextboxValidatorProvidedProperties
        vp = CType(ctrlProvidedProperties(ctrl), TextboxValidatorProvidedProperties)

        'Get error message for control
        Dim sError As String = GetErrorMessage(ctrl)

        'Coloring
        If sError.Length > 0 Then
            'Error: set color, save existing tooltip
            If Not InvalidBackColor.Equals(Color.Empty) Then
                If Not ctrl.BackColor.Equals(InvalidBackColor) Then vp.NormalBackColor = ctrl.BackColor
                ctrl.BackColor = InvalidBackColor
            End If
            If TooltipProvider IsNot Nothing Then
                ' A tooltip starting with "**", or the error being shown again, is treated as an error
                ' message, not the control's own tooltip. The conversion error built in
                ' GetErrorMessage starts with "**", so it is never saved as the original.
                If Left(TooltipProvider.GetToolTip(ctrl), 2) <> "**" AndAlso TooltipProvider.GetToolTip(ctrl) <> sError Then vp.ExistingToolTip = TooltipProvider.GetToolTip(ctrl)
                TooltipProvider.SetToolTip(ctrl, sError)
            End If
        Else
            'No error: restore color, existing tooltip
            ctrl.BackColor = vp.NormalBackColor
            If TooltipProvider IsNot Nothing Then TooltipProvider.SetToolTip(ctrl, vp.ExistingToolTip)
        End If

        'Display errors in central location (optional)
        If DisplayControl IsNot Nothing Then DisplayControl.Text = sError

        'Display errors using built in errorProvider (optional)
        If ErrorProvider IsNot Nothing Then ErrorProvider.SetError(ctrl, sError)

    End Sub


End Class
''' <summary>
''' Per-control settings. An empty MinValue, MaxValue or RegularExpression means that check is
''' skipped.
''' </summary>
Friend Class TextboxValidatorProvidedProperties
    Public DataType As DataTypeConstants
    Public RegularExpression As String = String.Empty
    Public MinValue As String = String.Empty
    Public MaxValue As String = String.Empty
    Public Required As Boolean = False
    Public ExistingToolTip As String
    Public NormalBackColor As Color = SystemColors.Window
    Public DisplayName As String
    Public CustomValidationEnabled As Boolean = True
End Class
