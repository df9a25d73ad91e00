Imports System.ComponentModel
Imports System.Resources

'**************************************************************************
'RequiredValidator
'   Validator provides extender properties to enable setting which
'   fields should validated as required.
'   Required fields that fail validation are highlighted.
'   Display errors in central location or in each control's tooltip
'   of error provider (or both)
'
'   Check box controls can be configured as tri-state; when this is done,
'   if the checkbox remains in its indeterminate state, validator will
'   assume it wasn't filled out.
'**************************************************************************
<ProvideProperty("DisplayName", GetType(Control)), _
ProvideProperty("CustomValidationEnabled", GetType(Control)), _
ProvideProperty("Required", GetType(Control))> _
Public Class RequiredValidator
    Inherits ValidatorBase
    Implements IExtenderProvider

    Private _resourceManager As ResourceManager

    ''' <summary>
    ''' Adding itself to the form's container means the container disposes this validator along with
    ''' the form.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component designer.
        InitializeComponent()
        ' Message suffixes are looked up by key in this embedded resource. IgnoreCase lets a key
        ' such as "isRequiredCombo" match regardless of case.
        _resourceManager = New ResourceManager("DataCentricUI.DataCentricUI", Me.GetType().Assembly)
        _resourceManager.IgnoreCase = True

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Dim ctrl As Control
            For Each ctrl In ctrlProvidedProperties.Keys
                RemoveHandler ctrl.Validating, AddressOf ValidatingHandler
                RemoveHandler ctrl.KeyUp, AddressOf CheckOnKeystrokeHandler
                RemoveHandler ctrl.MouseUp, AddressOf MouseUpHandler
                If TypeOf ctrl Is ComboBox Then
                    RemoveHandler CType(ctrl, ComboBox).DropDown, AddressOf DropDownHandler
                    RemoveHandler CType(ctrl, ComboBox).SelectedIndexChanged, AddressOf IndexChangedHandler
                End If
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
    ''' One flag for every combo box on this validator. The first DropDown sets it and this class
    ''' never clears it, so selection changes are validated only after some combo has been dropped
    ''' down.
    ''' </summary>
    Private bComboBoxesActive As Boolean = False
    Public Function CanExtend(ByVal extendee As Object) As Boolean Implements System.ComponentModel.IExtenderProvider.CanExtend
        If TypeOf extendee Is CheckBox OrElse TypeOf extendee Is ListControl OrElse TypeOf extendee Is CheckedListBox Then Return True
        Return False
    End Function

    ''' <summary>
    ''' ctrl must already have an entry created by one of the setters; otherwise vp is Nothing and
    ''' reading it throws. Returns String.Empty when the control is valid.
    ''' </summary>
    Public Overrides Function GetErrorMessage(ByVal ctrl As Control) As String

        'Read each provided property from hash table
        Dim vp As ValidatorProvidedProperties = CType(ctrlProvidedProperties(ctrl), ValidatorProvidedProperties)
        Dim sName As String
        ' In VB an unset (Nothing) DisplayName also equals String.Empty, so both cases fall back
        ' to the control's Name.
        If vp.DisplayName = String.Empty Then
            sName = ctrl.Name
        Else
            sName = vp.DisplayName
        End If

        If vp.Required Then

            If TypeOf ctrl Is CheckBox Then
                Dim ck As CheckBox = CType(ctrl, CheckBox)

                ' Only the indeterminate state counts as not filled in. Unchecked is a valid
                ' answer.
                If ck.CheckState = CheckState.Indeterminate Then
                    Return sName & _resourceManager.GetString("isRequiredCheckBox")
                End If
            End If

            If TypeOf ctrl Is CheckedListBox Then
                Dim lb As CheckedListBox = CType(ctrl, CheckedListBox)

                ' At least one item must be checked; a selection alone doesn't count.
                If lb.CheckedItems.Count <= 0 Then
                    Return sName & _resourceManager.GetString("isRequiredListBox")
                End If
            End If

            ' CheckedListBox is also a ListControl. It is excluded here so its selected index
            ' isn't judged after the checked-items test.
            If TypeOf ctrl Is ListControl And Not TypeOf ctrl Is CheckedListBox Then
                Dim cb As ListControl = CType(ctrl, ListControl)

                If TypeOf ctrl Is ComboBox Then
                    Dim c As ComboBox = CType(ctrl, ComboBox)

                    Select Case c.DropDownStyle
                        Case ComboBoxStyle.DropDownList
                            ' Text can't be typed in this style, so only a selected item meets the
                            ' requirement.
                            If c.SelectedIndex = -1 Then Return sName & _resourceManager.GetString("isRequiredCombo")

                        Case Else

                            ' Editable styles accept typed text that matches no item. It is an
                            ' error only when there is no selection and no text.
                            If c.SelectedIndex = -1 And c.Text = "" Then
                                Return sName & _resourceManager.GetString("isRequiredCombo")
                            End If

                    End Select

                Else
                    If cb.SelectedIndex = -1 Then Return sName & _resourceManager.GetString("isRequiredCombo")
                End If
            End If

        End If

        ' The custom validator runs only after the required checks pass, and its result becomes
        ' the whole message.
        If CustomValidator IsNot Nothing AndAlso vp.CustomValidationEnabled Then Return CustomValidate(ctrl)
        Return String.Empty

    End Function

    ''' <summary>
    ''' The first setter call for a control registers it and attaches the handlers. Later calls
    ''' return the same entry, so handlers are attached only once. The control's BackColor at
    ''' registration becomes its saved normal colour.
    ''' </summary>
    Private Function GetAddControl(ByVal ctrl As Control) As ValidatorProvidedProperties

        'Create/add entry under associated control in hash table
        If ctrlProvidedProperties.Contains(ctrl) Then

            Return CType(ctrlProvidedProperties(ctrl), ValidatorProvidedProperties)

        Else
            Dim vpNew As New ValidatorProvidedProperties
            ctrlProvidedProperties.Add(ctrl, vpNew)

            'Handle initial setup and hook UI to validator object.
            vpNew.NormalBackColor = ctrl.BackColor

            'Hook UI to validator object.
            AddHandler ctrl.Validating, AddressOf ValidatingHandler
            AddHandler ctrl.KeyUp, AddressOf CheckOnKeystrokeHandler

            'Combo boxes: track drop down and selection changes
            If TypeOf ctrl Is ComboBox Then
                Dim Combo As ComboBox = CType(ctrl, ComboBox)
                AddHandler Combo.DropDown, AddressOf DropDownHandler
                AddHandler Combo.SelectedIndexChanged, AddressOf IndexChangedHandler
            Else
                ' Checkboxes and list items change state on a click, so non-combo controls are
                ' rechecked on MouseUp.
                AddHandler ctrl.MouseUp, AddressOf MouseUpHandler
            End If

            Return vpNew
        End If

    End Function

#Region "Required"
    Public Function GetRequired(ByVal ctrl As Control) As Boolean
        Return (ctrlProvidedProperties.Contains(ctrl) AndAlso CType(ctrlProvidedProperties(ctrl), ValidatorProvidedProperties).Required)
    End Function

    Public Sub SetRequired(ByVal ctrl As Control, ByVal value As Boolean)
        GetAddControl(ctrl).Required = value
    End Sub
#End Region

#Region "DisplayName"
    Public Function GetDisplayName(ByVal ctrl As Control) As String
        If ctrlProvidedProperties.Contains(ctrl) Then
            Return CType(ctrlProvidedProperties(ctrl), ValidatorProvidedProperties).DisplayName
        Else
            Return String.Empty
        End If
    End Function

    Public Sub SetDisplayName(ByVal ctrl As Control, ByVal value As String)

        If value Is Nothing Then value = String.Empty

        GetAddControl(ctrl).DisplayName = value
    End Sub
#End Region

#Region "CustomValidationEnabled"
    Public Function GetCustomValidationEnabled(ByVal ctrl As Control) As Boolean
        If ctrlProvidedProperties.Contains(ctrl) Then
            Return CType(ctrlProvidedProperties(ctrl), ValidatorProvidedProperties).CustomValidationEnabled
        Else
            Return True
        End If
    End Function

    Public Sub SetCustomValidationEnabled(ByVal ctrl As Control, ByVal value As Boolean)
        GetAddControl(ctrl).CustomValidationEnabled = value
    End Sub
#End Region

#End Region

    Private Sub ValidatingHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If Not Enabled Then Exit Sub
        ' e.Cancel is never set, so an error is only shown and focus can still leave the control.
        If FormIsClosing() Then Exit Sub
        Dim ctrl As Control = CType(sender, Control)
        ProcessError(ctrl)
    End Sub

    Private Sub MouseUpHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not Enabled Then Exit Sub
        Dim ctrl As Control = CType(sender, Control)
        ProcessError(ctrl)
    End Sub

    Private Sub CheckOnKeystrokeHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If Not Enabled Then Exit Sub
        If FormIsClosing() Then Exit Sub
        Dim ctrl As Control = CType(sender, Control)
        ProcessError(ctrl)
    End Sub

    Private Sub DropDownHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        bComboBoxesActive = True
    End Sub
    Private Sub IndexChangedHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Enabled Then Exit Sub
        If Not bComboBoxesActive Then Exit Sub
        Dim ctrl As Control = CType(sender, Control)
        ProcessError(ctrl)
    End Sub

    ''' <summary>
    ''' ctrl must be registered. When there is no error, the colour is restored only if it is still
    ''' InvalidBackColor, so a colour set elsewhere in the meantime is kept.
    ''' </summary>
    Public Overrides Sub ProcessError(ByVal ctrl As Control)

        'Turn red if error
        Dim vp As ValidatorProvidedProperties
        vp = CType(ctrlProvidedProperties(ctrl), ValidatorProvidedProperties)

        'Get error message for control
        Dim sError As String = GetErrorMessage(ctrl)

        'Coloring
        If sError.Length > 0 Then
            'Error: set color, save existing tooltip
            If Not InvalidBackColor.Equals(Color.Empty) Then
                ' Save the current colour only when it isn't already the error colour. This stops
                ' repeated errors from overwriting the saved normal colour.
                If Not ctrl.BackColor.Equals(InvalidBackColor) Then vp.NormalBackColor = ctrl.BackColor
                ctrl.BackColor = InvalidBackColor
            End If
            If TooltipProvider IsNot Nothing Then
                ' A tooltip starting with "**", or the error being shown again, is an error message,
                ' not the control's own tooltip, so it isn't saved.
                If Left(TooltipProvider.GetToolTip(ctrl), 2) <> "**" AndAlso TooltipProvider.GetToolTip(ctrl) <> sError Then
                    vp.ExistingToolTip = TooltipProvider.GetToolTip(ctrl)
                End If
                TooltipProvider.SetToolTip(ctrl, sError)
            End If
        Else
            'Improved version: preserve other colors (disabled control, etc.)
            If ctrl.BackColor.Equals(InvalidBackColor) Then ctrl.BackColor = vp.NormalBackColor
            'No error: restore color, existing tooltip
            If TooltipProvider IsNot Nothing Then TooltipProvider.SetToolTip(ctrl, vp.ExistingToolTip)
        End If

        'Display errors in central location (optional)
        If DisplayControl IsNot Nothing Then DisplayControl.Text = sError

        'Display errors using built in errorProvider (optional)
        If ErrorProvider IsNot Nothing Then ErrorProvider.SetError(ctrl, sError)

    End Sub


End Class

''' <summary>
''' Per-control state kept in ctrlProvidedProperties. NormalBackColor is overwritten on
''' registration. CustomValidationEnabled defaults to True, matching what GetCustomValidationEnabled
''' reports for unregistered controls.
''' </summary>
Friend Class ValidatorProvidedProperties
    Public Required As Boolean
    Public ExistingToolTip As String
    Public NormalBackColor As Color = SystemColors.Window
    Public DisplayName As String
    Public CustomValidationEnabled As Boolean = True
End Class
