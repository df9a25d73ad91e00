' Combines up to three validators, a TextboxValidator, a RequiredValidator and a
' CustomValidationBinder, into one component whose counts, controls and messages cover all of
' them. Each validator slot is optional, and every aggregate skips any slot left Nothing. The list
' properties read each validator's InvalidCount and indexer and order the results by the controls'
' TabIndex. The summary and the default indexer are built on InvalidMessages. The custom
' validation container is copied into the validators only when it is assigned, so the validators
' should be set first.
Imports System.ComponentModel

Public Class ValidationManager
    Inherits System.ComponentModel.Component

    Sub New(ByVal Container As IContainer)
        ' Runs the parameterless constructor first, so InitializeComponent has run before the
        ' component joins the designer's container, which then disposes it along with the form.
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
        ' The child container is disposed only on an explicit Dispose, not during finalization.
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
    Dim m_ctlTextboxValidator As TextboxValidator
    ''' <summary>
    ''' Plain storage: assigning a validator here does not give it the current custom validation
    ''' container.
    ''' </summary>
    Public Property TextboxValidator() As TextboxValidator
        Get
            Return m_ctlTextboxValidator
        End Get
        Set(ByVal Value As TextboxValidator)
            m_ctlTextboxValidator = Value
        End Set
    End Property

    Dim m_ctlRequiredValidator As RequiredValidator
    Public Property RequiredValidator() As RequiredValidator
        Get
            Return m_ctlRequiredValidator
        End Get
        Set(ByVal Value As RequiredValidator)
            m_ctlRequiredValidator = Value
        End Set
    End Property

    Dim m_ctlCustomValidator As CustomValidationBinder
    Public Property CustomValidator() As CustomValidationBinder
        Get
            Return m_ctlCustomValidator
        End Get
        Set(ByVal Value As CustomValidationBinder)
            m_ctlCustomValidator = Value
        End Set
    End Property

    Dim m_objCustomValidation As iCustomValidationContainer
    <Browsable(False)> _
    Public Property CustomValidatonContainer() As iCustomValidationContainer
        Get
            Return m_objCustomValidation
        End Get
        Set(ByVal Value As iCustomValidationContainer)
            ' Only the validators set at this moment receive the value, so a validator assigned
            ' later keeps its own CustomValidator until this property is set again.
            m_objCustomValidation = Value
            If Not Me.RequiredValidator Is Nothing Then
                Me.RequiredValidator.CustomValidator = Value
            End If
            If Not Me.TextboxValidator Is Nothing Then
                Me.TextboxValidator.CustomValidator = Value
            End If
            If Not Me.CustomValidator Is Nothing Then
                Me.CustomValidator.CustomValidator = Value
            End If
        End Set
    End Property
#End Region

    <Browsable(False)> _
    Public ReadOnly Property InvalidCount() As Integer
        Get
            Dim iCount As Integer = 0

            ' The first term is assigned rather than added because iCount is still zero. Each
            ' validator's own InvalidCount is read on every call.
            If Not Me.TextboxValidator Is Nothing Then
                iCount = Me.TextboxValidator.InvalidCount
            End If
            If Not Me.RequiredValidator Is Nothing Then
                iCount += Me.RequiredValidator.InvalidCount
            End If
            If Not Me.CustomValidator Is Nothing Then
                iCount += Me.CustomValidator.InvalidCount
            End If
            Return iCount
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property InvalidControls() As ArrayList
        Get
            ' Keyed by TabIndex and then the order found, so the result comes out in tab order and
            ' two invalid controls with the same TabIndex (controls in different containers, or
            ' one control reported by two validators) are both kept.
            Dim slInvalid As New SortedList(InvalidCount)
            ' For example, if the TextboxValidator reports TabIndex 3 then 1, and the
            ' RequiredValidator reports TabIndex 1, the keys are (3,0), (1,1) and (1,2), and the
            ' output order is (1,1), (1,2), (3,0).
            Dim c As Control, o As Object
            Dim i As Integer

            If Not Me.TextboxValidator Is Nothing Then
                For i = 0 To Me.TextboxValidator.InvalidCount - 1
                    c = Me.TextboxValidator(i)
                    slInvalid.Add(Tuple.Create(c.TabIndex, slInvalid.Count), c)
                Next
            End If
            If Not Me.RequiredValidator Is Nothing Then
                For i = 0 To Me.RequiredValidator.InvalidCount - 1
                    c = Me.RequiredValidator(i)
                    slInvalid.Add(Tuple.Create(c.TabIndex, slInvalid.Count), c)
                Next
            End If
            If Not Me.CustomValidator Is Nothing Then
                For i = 0 To Me.CustomValidator.InvalidCount - 1
                    c = Me.CustomValidator(i)
                    slInvalid.Add(Tuple.Create(c.TabIndex, slInvalid.Count), c)
                Next
            End If

            ' Copies the SortedList values into an ArrayList, in the list's key order.
            Dim a As New ArrayList

            'Sort values
            For Each o In slInvalid.Values
                c = CType(o, Control)
                a.Add(c)
            Next

            Return a
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property InvalidMessages() As ArrayList
        Get
            ' Uses the same keys in the same validator order as InvalidControls, so entry i here
            ' is the message for entry i there, as long as the validators report the same controls
            ' between the two calls.
            Dim slInvalid As New SortedList(InvalidCount)
            Dim c As Control, o As Object, s As String
            Dim iIndex As Integer

            If Not Me.TextboxValidator Is Nothing Then
                For iIndex = 0 To Me.TextboxValidator.InvalidCount - 1
                    c = Me.TextboxValidator(iIndex)
                    s = Me.TextboxValidator.GetErrorMessage(c)
                    slInvalid.Add(Tuple.Create(c.TabIndex, slInvalid.Count), s)
                Next
            End If
            If Not Me.RequiredValidator Is Nothing Then
                For iIndex = 0 To Me.RequiredValidator.InvalidCount - 1
                    c = Me.RequiredValidator(iIndex)
                    s = Me.RequiredValidator.GetErrorMessage(c)
                    slInvalid.Add(Tuple.Create(c.TabIndex, slInvalid.Count), s)
                Next
            End If
            If Not Me.CustomValidator Is Nothing Then
                For iIndex = 0 To Me.CustomValidator.InvalidCount - 1
                    c = Me.CustomValidator(iIndex)
                    s = Me.CustomValidator.GetErrorMessage(c)
                    slInvalid.Add(Tuple.Create(c.TabIndex, slInvalid.Count), s)
                Next
            End If

            Dim a As New ArrayList

            'Sort output
            For Each o In slInvalid.Values
                s = CStr(o)
                a.Add(s)
            Next

            Return a
        End Get
    End Property

    <Browsable(False)> _
    Default Public ReadOnly Property InvalidMessage(ByVal iIndex As Integer) As String
        Get
            ' Rebuilds the whole sorted message list on every access. An index outside 0 to
            ' Count-1 throws from ArrayList.Item.
            Dim a As ArrayList = InvalidMessages
            Return CStr(a.Item(iIndex))
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property ValidationSummary() As String
        Get
            Dim a As ArrayList, o As Object, s As String, m As String

            s = ""
            a = InvalidMessages
            For Each o In a
                m = CStr(o)
                ' Empty messages are dropped. For example, the messages "A", "" and "B" give " -
                ' A" followed by a CRLF and then " - B".
                If Len(m) > 0 Then
                    If Len(s) > 0 Then
                        s = s & vbCrLf
                    End If
                    s = s & " - " & m
                End If
            Next

            Return s
        End Get
    End Property

    Public Function GetErrorMessage(ByVal ctrl As Control) As String
        ' The TextboxValidator takes precedence when both validators extend the control. The
        ' CustomValidator slot is not consulted here.
        If Not Me.TextboxValidator Is Nothing AndAlso Me.TextboxValidator.CanExtend(ctrl) Then
            Return Me.TextboxValidator.GetErrorMessage(ctrl)
        End If
        If Not Me.RequiredValidator Is Nothing AndAlso Me.RequiredValidator.CanExtend(ctrl) Then
            Return Me.RequiredValidator.GetErrorMessage(ctrl)
        End If
        ' Also returned when neither validator is set or neither extends ctrl, so an empty string
        ' does not tell these cases apart.
        Return String.Empty
    End Function

End Class
