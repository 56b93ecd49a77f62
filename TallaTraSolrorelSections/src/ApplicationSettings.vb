Namespace Global.TallaTra.Configuration

  ''' <summary>
  ''' One of the program's settings, read from the appSettings of the program's .config file;
  ''' a key that is not there gives the caller's default.
  ''' </summary>
  Public Class ApplicationSettings

    Private ReadOnly _value As String

    Private Sub New(ByVal value As String)
      _value = value
    End Sub

    Public Shared ReadOnly Property SharedInstance(ByVal key As String, ByVal defaultValue As String) As ApplicationSettings
      Get
        Dim value As String = System.Configuration.ConfigurationManager.AppSettings(key)
        If value Is Nothing Then value = defaultValue
        Return New ApplicationSettings(value)
      End Get
    End Property

    Public ReadOnly Property Value() As String
      Get
        Return _value
      End Get
    End Property

  End Class

End Namespace
