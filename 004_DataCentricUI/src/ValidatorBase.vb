Imports System.ComponentModel

#Region "Enums Defined"
Public Enum DataTypeConstants
    StringType = 0
    ByteType = 1
    Int16Type = 2
    Int32Type = 3
    Int64Type = 4
    SingleType = 5
    DoubleType = 6
    DecimalType = 7
    DateTimeType = 8
End Enum
#End Region

''' <summary>
''' Implementations return an error message for ctrl, or an empty string when it is valid.
''' </summary>
Public Interface iCustomValidationContainer
    Function CustomValidate(ByVal ctrl As Control) As String
End Interface

''' <summary>
''' Base for validators that keep their controls as the keys of ctrlProvidedProperties. An empty
''' message from GetErrorMessage means valid.
''' </summary>
Public MustInherit Class ValidatorBase
    Inherits System.ComponentModel.Component

    Sub New(ByVal Container As IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        components = New System.ComponentModel.Container()
    End Sub

#Region "Properties.."
    ''' <summary>
    ''' Keys are the validated controls. Hashtable enumeration order is unspecified, so the
    ''' index-based members here do not follow tab order; ValidationManager sorts by TabIndex for
    ''' that.
    ''' </summary>
    Friend ctrlProvidedProperties As New Hashtable

    ''' <summary>
    '''     Enable or disable validation
    ''' </summary>
    <DefaultValue(True), Description("Enable or disable validation")> _
    Public Property Enabled() As Boolean
        Get
            Return m_Enabled
        End Get
        Set(ByVal Value As Boolean)
            m_Enabled = Value
        End Set
    End Property
    Dim m_Enabled As Boolean = True

    ''' <summary>
    '''     The control used to display validation
    '''     error messages
    ''' </summary>
    <Browsable(False), Description("The control used to display validation error messages")> _
    Public Property DisplayControl() As Control
        Get
            Return m_DisplayControl
        End Get
        Set(ByVal Value As Control)
            m_DisplayControl = Value
        End Set
    End Property
    Dim m_DisplayControl As Control

    ''' <summary>
    '''     The control used to display validation
    ''' error messages as tooltips
    ''' </summary>
    <Description("The control used to display validation error messages as tooltips")> _
    Public Property TooltipProvider() As ToolTip
        Get
            Return m_TooltipProvider
        End Get
        Set(ByVal Value As ToolTip)
            m_TooltipProvider = Value
        End Set
    End Property
    Dim m_TooltipProvider As ToolTip

    ''' <summary>
    '''     The control used to display an icon and a
    '''     validation error message for invalid controls
    ''' </summary>
    <Description("The control used to display an icon and a validation error message for invalid controls")> _
    Public Property ErrorProvider() As ErrorProvider
        Get
            Return m_ErrorProvider
        End Get
        Set(ByVal Value As ErrorProvider)
            m_ErrorProvider = Value
        End Set
    End Property
    Dim m_ErrorProvider As ErrorProvider

    ''' <summary>
    '''     The background color for controls with
    '''     invalid data
    ''' </summary>
    <Description("The background color for controls with invalid data")> _
    Public Property InvalidBackColor() As Color
        Get
            Return m_InvalidBackColor
        End Get
        Set(ByVal Value As Color)
            m_InvalidBackColor = Value
        End Set
    End Property
    ''' <summary>
    ''' New Color equals Color.Empty until a colour is set.
    ''' </summary>
    Dim m_InvalidBackColor As New Color


    Dim m_objCustomValidation As iCustomValidationContainer
    <Browsable(False)> _
    Public Property CustomValidator() As iCustomValidationContainer
        Get
            Return m_objCustomValidation
        End Get
        Set(ByVal Value As iCustomValidationContainer)
            m_objCustomValidation = Value
        End Set
    End Property
#End Region

    'Cache reference to method info about the .Net method WmClose 
    Private wmCloseMethod As System.Reflection.MethodInfo = GetType(Form).GetMethod("WmClose", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
    'Cache reference to method info about the .Net method WndProc 
    Private wndProcMethod As System.Reflection.MethodInfo = GetType(Form).GetMethod("WndProc", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)

    ''' <summary>
    ''' Returns True on an empty message. Otherwise ProcessError runs as a side effect, so every
    ''' member that counts or lists invalid controls also refreshes the error display.
    ''' </summary>
    Public Function ValidateControl(ByVal ctrl As Control) As Boolean
        Dim sMsg As String
        sMsg = GetErrorMessage(ctrl)
        If sMsg = String.Empty Then
            Return True
        End If
        ProcessError(ctrl)
        Return False
    End Function

    <Browsable(False)> _
    Public ReadOnly Property InvalidCount() As Integer
        Get
            Dim objCtrl As Control
            Dim iCount As Integer = 0

            For Each objCtrl In ctrlProvidedProperties.Keys
                If Not ValidateControl(objCtrl) Then
                    iCount += 1
                End If
            Next
            Return iCount
        End Get
    End Property

    ''' <summary>
    ''' Indexes only the invalid controls, in Hashtable order. A negative index, or one at or beyond
    ''' the invalid count, returns Nothing. Example: with three invalid controls, index 3 gives
    ''' Nothing.
    ''' </summary>
    Default Public ReadOnly Property InvalidControl(ByVal iIndex As Integer) As Control
        Get
            Dim objCtrl As Control
            Dim iCount As Integer = 0

            For Each objCtrl In ctrlProvidedProperties.Keys
                If Not ValidateControl(objCtrl) Then
                    If iCount = iIndex Then
                        Return objCtrl
                    End If
                    iCount += 1
                End If
            Next
            Return Nothing
        End Get
    End Property

    Protected Function CustomValidate(ByVal ctrl As Control) As String
        ' CustomValidator must be set before this is called, or the call throws
        ' NullReferenceException.
        Dim sError As String = CustomValidator.CustomValidate(ctrl)
        ' Wraps a non-empty message in double asterisks, e.g. "Too short" becomes "**Too short**".
        ' VB string comparison treats Nothing as empty, so a Nothing result is returned unwrapped.
        If sError <> String.Empty Then sError = "**" & sError & "**"
        Return sError
    End Function

    Public Function ValidateAll() As Boolean
        Dim objCtrl As Control, bValid As Boolean = True

        ' No early exit: every control is validated so ProcessError marks all invalid controls,
        ' not just the first.
        For Each objCtrl In ctrlProvidedProperties.Keys
            If Not ValidateControl(objCtrl) Then
                bValid = False
            End If
        Next
        Return bValid
    End Function

    ''' <summary>
    ''' Checks to see if the form is in the process of closing. This
    ''' helps avoid unwanted triggering of the validation requests.
    ''' </summary>
    Friend Function FormIsClosing() As Boolean
        ' Walks the call stack looking for Form.WmClose. The search stops at the nearest
        ' Form.WndProc, so only the message currently being handled counts. When WmClose is not
        ' found first, the function returns False by default.
        Dim st As New Diagnostics.StackTrace
        Dim frm As Diagnostics.StackFrame
        Dim m As System.Reflection.MethodInfo
        Dim iFrame As Integer

        ' Ignore the first 2 frames because they will be within this class
        For iFrame = 2 To st.FrameCount - 1
            frm = st.GetFrame(iFrame)
            'Get a reference to the method used in the stack frame
            m = CType(frm.GetMethod, System.Reflection.MethodInfo)

            If m Is wmCloseMethod Then
                Return True
            ElseIf m Is wndProcMethod Then
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Must return an empty string for a valid control. Any other text marks the control invalid
    ''' and becomes its message.
    ''' </summary>
    Public MustOverride Function GetErrorMessage(ByVal ctrl As Control) As String
    ''' <summary>
    ''' ValidateControl calls this for each control whose message is non-empty.
    ''' </summary>
    Public MustOverride Sub ProcessError(ByVal ctrl As Control)

    <Browsable(False)> _
    Public ReadOnly Property ValidationSummary() As String
        Get
            Dim objCtrl As Control, sMessage As String, sSummary As String

            sSummary = ""
            ' Unlike ValidateControl, this reads messages without calling ProcessError. Messages
            ' are joined with CR LF in Hashtable order with no prefix, and all valid gives "".
            For Each objCtrl In ctrlProvidedProperties.Keys
                sMessage = GetErrorMessage(objCtrl)
                If Len(sMessage) > 0 Then
                    If Len(sSummary) > 0 Then
                        sSummary = sSummary & vbCrLf
                    End If
                    sSummary = sSummary & sMessage
                End If
            Next
            Return sSummary
        End Get
    End Property


End Class
