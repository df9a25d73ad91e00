Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing

' /// <summary>
' ///    An extender control that provides customized control validation.
' /// </summary>
<ProvideProperty("DisplayName", GetType(Control)), ProvideProperty("CustomValidationEnabled", GetType(Control))> Partial Public Class CustomValidationBinder
    Inherits ValidatorBase
    Implements IExtenderProvider

    '/# <Summary>
    '/# Name:        New
    '/# Description: Default constructor.
    '/# Parameter:   IContainer Container - the class designers container object.
    '/# Note:        None
    '/# </Summary>
    Public Sub New(ByVal Container As IContainer) '	'required for Windows.Forms Class Composition Designer support
        Me.New()
        ' Adding this binder to the designer container lets the container dispose it together with
        ' the form.
        Container.Add(Me)
    End Sub

    '/# <Summary>
    '/# Name:        New
    '/# Description: Default constructor for Windows Form Designer.
    '/# Parameter:   None
    '/# </Summary>
    Public Sub New()
        '	This call is required by the Windows.Forms Form Designer.
        '	This method is required for Windows.Forms Class Composition Designer support
        InitializeComponent()

        '	Add any initialization after the InitializeComponent() call


    End Sub

    '/# <Summary>
    '/# Name:        Dispose
    '/# Description: Disposes the object.
    '/# Parameter:   None
    '/# Note:        None
    '/# </Summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If (disposing) Then
            Dim ctrl As Control
            ' Unsubscribe from every registered control so none of them calls back into a disposed
            ' binder.
            For Each ctrl In Me.ctrlProvidedProperties.Keys
                ' Remove the subscription to this particular control	
                RemoveHandler ctrl.Validating, AddressOf Me.ValidatingHandler
                RemoveHandler ctrl.MouseUp, AddressOf Me.MouseUpHandler
            Next ctrl
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If

        MyBase.Dispose(disposing)
    End Sub

    '// Required by the Windows Forms Designer
    Private components As System.ComponentModel.IContainer

    ' /// <summary>
    ' ///     Required method for Designer support - do not modify
    ' ///     the contents of this method with the code editor.
    ' /// </summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

    ' /// <summary>
    ' ///     Determines whether this instance can extend the specified extendee.
    ' /// </summary>
    ' /// <param name="extendee">Control to verify that the validator may extend.</param>
    ' /// <returns>true if this instance can extend the specified extendee; otherwise, false.</returns>
    ' /// <remarks>The custom validation binder will not extend controls that are not useful to validate.</remarks>
    Public Function CanExtend(ByVal extendee As Object) As Boolean Implements System.ComponentModel.IExtenderProvider.CanExtend
        ' The listed types get no provided properties; every other extendee is accepted.
        If (TypeOf extendee Is Button) _
            Or (TypeOf extendee Is Panel) _
            Or (TypeOf extendee Is PictureBox) _
            Or (TypeOf extendee Is LinkLabel) _
            Or (TypeOf extendee Is MainMenu) _
            Or (TypeOf extendee Is TabControl) _
            Or (TypeOf extendee Is Timer) _
            Or (TypeOf extendee Is Splitter) _
            Or (TypeOf extendee Is ContextMenu) _
            Or (TypeOf extendee Is StatusBar) _
            Then
            Return False
        Else
            Return True
        End If
    End Function

    ' / <summary>
    ' /     Returns the error message associated with the custom validation failure.
    ' / </summary>
    ' / <param name="ctrl">The validated control</param>
    ' / <returns>The error message associated with the custom validation failure.</returns>
    Public Overrides Function GetErrorMessage(ByVal ctrl As Control) As String
        Dim customValidatorPP As CustomValidatorProvidedProperties = ctrlProvidedProperties.Item(ctrl)

        ' An empty string means the control passed. If a CustomValidator is set, ctrl must already
        ' be registered through GetAddControl, because its record is read here.
        If (Not (CustomValidator Is Nothing)) AndAlso (customValidatorPP.CustomValidationEnabled) Then
            Return CustomValidate(ctrl)
        Else
            Return String.Empty
        End If
    End Function

    ' /* <summary>
    ' **       Name: GetAddControl
    ' ** Parameters: Control ctrl - control to get and add to the control properties collection.
    ' **    Actions: If in the control properties collection, return the
    ' **             CustomValidatorProvidedProperties object it controls.  Otherwise,
    ' **             create a new CustomValidatorProvidedProperties,
    ' **             and initialize it with the back color of the control. Then,
    ' **             subscribe to the control's Validating event.
    ' **             Return the CustomValidatorProvidedProperties item.
    ' **
    ' ** </summary>
    ' */
    Private Function GetAddControl(ByVal ctrl As Control) As CustomValidatorProvidedProperties

        ' If this control has already been added, just return the properties object.
        If Me.ctrlProvidedProperties.Contains(ctrl) Then
            ' Return the existing record so the Validating and MouseUp handlers are attached only
            ' once per control.
            Return CType(ctrlProvidedProperties.Item(ctrl), CustomValidatorProvidedProperties)
        End If

        ' The control has not been added to the hashtable yet, so add it.
        Dim ProvidedPropertiesInstance As New CustomValidatorProvidedProperties
        Me.ctrlProvidedProperties.Add(ctrl, ProvidedPropertiesInstance)
        ' The color is captured at registration, before any failure can apply InvalidBackColor.
        ProvidedPropertiesInstance.NormalBackColor = ctrl.BackColor

        ' Start validating.
        AddHandler ctrl.Validating, New System.ComponentModel.CancelEventHandler(AddressOf Me.ValidatingHandler)
        AddHandler ctrl.MouseUp, New System.Windows.Forms.MouseEventHandler(AddressOf Me.MouseUpHandler)
        Return ProvidedPropertiesInstance
    End Function

    ' /// <summary>
    ' ///     Gets a value indicating whether custom control custom validation is enabled for the specified
    ' ///     control.
    ' /// </summary>
    ' /// <param name="ctrl">The control for which the custom validation enable setting is returned.</param>
    ' /// <returns>true if automatic custom validation is enabled for the control with which custom validation
    ' ///     is associated; otherwise, false.</returns>
    Public Function GetCustomValidationEnabled(ByVal ctrl As Control) As Boolean
        ' Reading the setting never registers the control; unregistered controls report True,
        ' matching the default in CustomValidatorProvidedProperties.
        If Not (ctrlProvidedProperties.Contains(ctrl)) Then Return True
        Dim uiPP As CustomValidatorProvidedProperties = ctrlProvidedProperties.Item(ctrl)
        Return uiPP.CustomValidationEnabled
    End Function

    ' /// <summary>
    ' ///     Enables or disables custom control validation for the specified control.
    ' /// </summary>
    ' /// <param name="ctrl">The control for which the custom validation enable setting is returned.</param>
    ' /// <param name="value">true to enable control validation for the specified control; otherwise, false.</param>
    Public Sub SetCustomValidationEnabled(ByVal ctrl As Control, ByVal value As Boolean)
        ' Registers the control even when value is False, so its handlers are attached and
        ' validation can be turned back on later.
        Dim uiPP As CustomValidatorProvidedProperties = GetAddControl(ctrl)
        uiPP.CustomValidationEnabled = value
    End Sub

    ' /// <summary>
    ' ///     The event handler that fires when the Validating event fires for any
    ' ///     of the associated controls.
    ' /// </summary>
    ' /// <param name="sender">The object firing the event (a control in the form to be validated).</param>
    ' /// <param name="e">Event parameters. NOT USED.</param>
    Private Sub ValidatingHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' This handler never sets e.Cancel, so a failing control never holds the focus; it only
        ' changes how the control looks.
        If Not Enabled Then Exit Sub
        If FormIsClosing() Then Exit Sub

        Dim ctrl As Control = CType(sender, Control)

        ' Do custom validation.
        ProcessError(ctrl)
    End Sub

    ' /// <summary>
    ' ///     Responds to a mouse up event.
    ' /// </summary>
    ' /// <param name="sender">The object firing the event (a control in the form to be validated).</param>
    ' /// <param name="e">Event parameters. NOT USED.</param>
    Private Sub MouseUpHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' A mouse click refreshes the error display even while focus stays on the control.
        If Not Enabled Then Exit Sub
        If FormIsClosing() Then Exit Sub
        Dim ctrl As Control = CType(sender, Control)
        ProcessError(ctrl)
    End Sub

    ' /// <summary>
    ' ///     Modify a control's to reflect whether its custom validation passed or failed.
    ' /// </summary>
    ' /// <param name="ctrl">The control whose appearance should be adjusted to match its 
    ' ///    custom validation result</param>
    Public Overrides Sub ProcessError(ByVal ctrl As Control)
        Dim customValidatorPP As CustomValidatorProvidedProperties = ctrlProvidedProperties.Item(ctrl)
        Dim errorMessage As String = Me.GetErrorMessage(ctrl)
        If errorMessage.Length > 0 Then 'the control failed validation
            ' If an error message is defined, set the background color to indicate the error
            ' and set the tool tip (if a ToolTipProvider is defined).
            If Not (InvalidBackColor.Equals(Color.Empty)) Then
                ' Only save the current color when it is not already the invalid color, so a
                ' second failure in a row keeps the true normal color instead of storing
                ' InvalidBackColor as the color to restore.
                If Not ctrl.BackColor.Equals(InvalidBackColor) Then customValidatorPP.NormalBackColor = ctrl.BackColor
                ctrl.BackColor = InvalidBackColor
            End If

            ' Set the tool tip.
            If TooltipProvider IsNot Nothing Then
                ' A tooltip beginning with "**" is taken as an error message left by an earlier
                ' failure and is not saved as the original; any other text overwrites
                ' ExistingToolTip before the error replaces it.
                If Left(TooltipProvider.GetToolTip(ctrl), 2) <> "**" Then
                    customValidatorPP.ExistingToolTip = TooltipProvider.GetToolTip(ctrl)
                End If
                TooltipProvider.SetToolTip(ctrl, errorMessage)
            End If
        Else 'the control passed validation
            ' Restore the normal BackColor if InvalidBackColor is assigned.
            If ctrl.BackColor.Equals(InvalidBackColor) Then ctrl.BackColor = customValidatorPP.NormalBackColor

            ' Restore the Tool Tip (if any) if a ToolTipProvider is defined.
            If TooltipProvider IsNot Nothing Then _
                TooltipProvider.SetToolTip(ctrl, customValidatorPP.ExistingToolTip)
        End If

        ' Set the DisplayControl text.
        If DisplayControl IsNot Nothing Then DisplayControl.Text = errorMessage

        ' Set the error provider.
        If ErrorProvider IsNot Nothing Then ErrorProvider.SetError(ctrl, errorMessage)
    End Sub

End Class

' /// <summary>
' ///     A private class used to store control-by-control information needed for
' ///     the provided-properties behavior and ErrorProvider/ToolTip behavior of the
' ///     CustomValidationBinder.
' /// </summary>
Friend Class CustomValidatorProvidedProperties ' holds values for the controls hashtable on the parent object

    Public ExistingToolTip As String ' the existing tool tip for the control
    ''' <summary>
    ''' Used only until GetAddControl overwrites it with the control's own BackColor.
    ''' </summary>
    Public NormalBackColor As Color = System.Drawing.SystemColors.Window ' the control's default BackColor

    ''' <summary>
    ''' Defaults to True, the same value GetCustomValidationEnabled reports for a control that has
    ''' no record.
    ''' </summary>
    Public CustomValidationEnabled As Boolean = True ' is automatic custom validation enabled for the control?

End Class
