' Attaches DataField and Direction values to supported WinForms controls as designer extender
' properties, keeping one ProviderProperties record per control in a hashtable keyed by the
' control itself. CanExtend picks which controls get the properties. The Get methods return
' defaults when a control has no record, and the Set methods create the record on first use.
' Setting an empty DataField removes the control's whole record, so a Direction set earlier
' reverts to directionBoth.
Imports System.ComponentModel

'**************************************************************************
'FieldManagerProvider
'   Hooks extender property onto to all relevant controls, to facilitate
'   setting up the properties to facilitate which control fields should be bound to.
'**************************************************************************
<ProvideProperty("Direction", GetType(Control)), _
ProvideProperty("DataField", GetType(Control)), _
ProvideProperty("Validations", GetType(Control))> _
Public Class FieldManagerProvider
    Inherits System.ComponentModel.Component
    Implements IExtenderProvider

    ''' <summary>
    ''' Maps each extended control to its ProviderProperties. A control with no entry reads as
    ''' DataField "" and Direction directionBoth.
    ''' </summary>
    Private colManagerFields As Hashtable
    ''' <summary>
    ''' Kept equal to the DefaultValue on the Delimiter property, so the designer treats ";" as
    ''' unchanged and does not serialize it.
    ''' </summary>
    Private m_sDelimiter As String = ";"

    Public Function CanExtend(ByVal target As Object) As Boolean Implements IExtenderProvider.CanExtend
        ' Only these seven control types receive the properties. A CheckedListBox also passes,
        ' because it derives from ListBox.
        If TypeOf target Is TextBox Or TypeOf target Is System.Windows.Forms.Label _
            Or TypeOf target Is ComboBox Or TypeOf target Is ListBox _
            Or TypeOf target Is Panel Or TypeOf target Is DateTimePicker _
            Or TypeOf target Is CheckBox Then
            Return True
        End If
        Return False
    End Function

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        colManagerFields = New Hashtable()

    End Sub

    'Required by the Component Designer
    Private Sub InitializeComponent()
    End Sub

#Region "Delimiter"
    <DefaultValue(";"), _
     Description("Delimiter to use for lists in CheckedListBox controls")> _
    Public Property Delimiter() As String
        Get
            Return m_sDelimiter
        End Get
        Set(ByVal Value As String)
            m_sDelimiter = Value
        End Set
    End Property
#End Region

#Region "DataField"
    <DefaultValue(""), _
    Description("Data field in data row to hook this control to")> _
    Public Function GetDataField(ByVal ctrl As Control) As String

        ' The Hashtable indexer yields Nothing for an absent key, so unknown controls get an empty
        ' string instead of an exception.
        If colManagerFields(ctrl) Is Nothing Then Return String.Empty

        Dim ctrlProviderProperties As ProviderProperties = CType(colManagerFields(ctrl), ProviderProperties)
        Return ctrlProviderProperties.DataField

    End Function

    Public Sub SetDataField(ByVal ctrl As Control, ByVal value As String)

        ' Nothing is normalized first so the Length test below cannot throw.
        If value Is Nothing Then value = String.Empty

        If value.Length = 0 Then
            ' Remove on an absent key does nothing. On a present key it also discards the stored
            ' Direction.
            colManagerFields.Remove(ctrl)
        Else
            ' Add is reached only after this Nothing check, because Hashtable.Add throws when the
            ' key already exists.
            If colManagerFields(ctrl) Is Nothing Then

                'Add new provider properties class; set datafield
                Dim ctrlProviderProperties As New ProviderProperties
                ctrlProviderProperties.DataField = value
                colManagerFields.Add(ctrl, ctrlProviderProperties)

            Else

                Dim ctrlProviderProperties As ProviderProperties = CType(colManagerFields(ctrl), ProviderProperties)

                'Set data field
                ctrlProviderProperties.DataField = value
            End If
        End If

    End Sub
#End Region

#Region "Direction"
    <DefaultValue(FieldManagerProvider.enuDirection.directionBoth)> _
    Public Function GetDirection(ByVal ctrl As System.Windows.Forms.Control) As FieldManagerProvider.enuDirection

        ' Matches the DefaultValue attribute, so a control without a record shows the designer
        ' default.
        If colManagerFields(ctrl) Is Nothing Then Return enuDirection.directionBoth

        Dim ctrlProviderProperties As ProviderProperties = CType(colManagerFields(ctrl), ProviderProperties)
        Return ctrlProviderProperties.Direction

    End Function

    Public Sub SetDirection(ByVal ctrl As Control, ByVal value As FieldManagerProvider.enuDirection)

        ' Any value, including directionBoth, creates a record here. A control given only a
        ' Direction therefore has a record whose DataField is Nothing, and GetDataField returns
        ' Nothing rather than String.Empty.
        If colManagerFields(ctrl) Is Nothing Then
            Dim ctrlProviderProperties As New ProviderProperties
            ctrlProviderProperties.Direction = value
            colManagerFields.Add(ctrl, ctrlProviderProperties)
        Else
            Dim ctrlProviderProperties As ProviderProperties = CType(colManagerFields(ctrl), ProviderProperties)
            ctrlProviderProperties.Direction = value
        End If

    End Sub
#End Region

    'ProviderProperties
    '   Holds providers for various properties for controls
    Private Class ProviderProperties
        Private msDataField As String
        Private m_Direction As FieldManagerProvider.enuDirection
        Private mnValidations As Integer

        Public Property DataField() As String
            Get
                Return msDataField
            End Get
            Set(ByVal Value As String)
                msDataField = Value
            End Set
        End Property

        Public Property Direction() As FieldManagerProvider.enuDirection
            Get
                Return m_Direction
            End Get
            Set(ByVal Value As FieldManagerProvider.enuDirection)
                m_Direction = Value
            End Set
        End Property

        Public Property Validations() As Integer
            Get
                Return mnValidations
            End Get
            Set(ByVal Value As Integer)
                mnValidations = Value
            End Set
        End Property
    End Class

    Public Enum enuDirection
        ''' <summary>
        ''' First member, value 0, so a freshly created ProviderProperties starts as directionBoth.
        ''' </summary>
        directionBoth
        directionToControlsOnly
        directionToDataRowOnly
    End Enum

    ''' <summary>
    ''' Values are distinct powers of two, so they can be combined in the Integer Validations field;
    ''' for example, Required plus Numeric is 3.
    ''' </summary>
    Public Enum enuValidationType
        valtypeNone = 0
        valtypeRequired = 1
        valtypeNumeric = 2
        valtypeSSN = 4
    End Enum
End Class
