' Holds application-wide state in module properties that read and write private fields with no
' checks, so every caller shares one copy. The strings are Nothing and the counts are 0 until
' something sets them.
Option Explicit On
Module mVariables

  ' Commonly used variables.
  Private m_APPLIANCE_STARTUP_PATH As String
  Private m_EXPLORER_PATH As String
  ''' <summary>
  ''' The counts are only stored here. Nothing in this module recomputes them.
  ''' </summary>
  Private m_FILE_COUNT As Integer
  Private m_FOLDER_COUNT As Integer
  Private m_NETWORK_OBJECTS As String

  Public Property APPLIANCE_STARTUP_PATH() As String
    Get
      Return m_APPLIANCE_STARTUP_PATH
    End Get
    Set(ByVal value As String)
      m_APPLIANCE_STARTUP_PATH = value
    End Set
  End Property

  ' Holds current navigation path
  Public Property EXPLORER_PATH() As String
    Get
      Return m_EXPLORER_PATH
    End Get
    Set(ByVal value As String)
      m_EXPLORER_PATH = value
    End Set
  End Property

  Public Property FILE_COUNT() As Integer
    Get
      Return m_FILE_COUNT
    End Get
    Set(ByVal value As Integer)
      m_FILE_COUNT = value
    End Set
  End Property

  Public Property FOLDER_COUNT() As Integer
    Get
      Return m_FOLDER_COUNT
    End Get
    Set(ByVal value As Integer)
      m_FOLDER_COUNT = value
    End Set
  End Property

  Public Property NETWORK_OBJECTS() As String
    Get
      Return m_NETWORK_OBJECTS
    End Get
    Set(ByVal value As String)
      m_NETWORK_OBJECTS = value
    End Set
  End Property

End Module
