Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Saved and loaded with XmlSerializer, so only public read/write properties are stored and a
''' public parameterless constructor is required.
''' </summary>
Public Class SmtpServerSettings

#Region " Properties "

  Public Property Server As String
  Public Property Port As Integer
  Public Property RequiresSsl As Boolean
  Public Property Username As String
  Public Property EncryptedPassword As String
  Public Property FromAddress As String

  ''' <summary>
  ''' Not written to the file. LoadFromFile sets it to the path it read from; SaveToFile leaves it
  ''' unchanged.
  ''' </summary>
  <XmlIgnore()>
  Public Property FilePath As String

#End Region

#Region " Methods "

  ''' <summary>
  ''' Save these settings to the specified location
  ''' </summary>
  ''' <param name="FilePath">The file to save to</param>
  ''' <remarks></remarks>
  Public Sub SaveToFile(ByVal FilePath As String)
    'Save settings object to XML file (overwrites existing file if it exists)

    If Path.GetDirectoryName(FilePath) <> String.Empty AndAlso Not Directory.Exists(Path.GetDirectoryName(FilePath)) Then Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
    ' FileMode.Create truncates an existing file, so earlier settings are replaced rather than
    ' merged.
    Using fs As New FileStream(FilePath, FileMode.Create)
      Dim x As New XmlSerializer(GetType(SmtpServerSettings))

      x.Serialize(fs, Me)
    End Using

  End Sub

  ''' <summary>
  '''  Load the settings from the specified file
  ''' </summary>
  ''' <param name="FilePath">The file to load from</param>
  Public Shared Function LoadFromFile(ByVal FilePath As String) As SmtpServerSettings
    'Load these settings from a file
    Using fs As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
      Dim x As New XmlSerializer(GetType(SmtpServerSettings))
      Dim Settings As SmtpServerSettings = CType(x.Deserialize(fs), SmtpServerSettings)
      If Settings IsNot Nothing Then Settings.FilePath = FilePath

      Return Settings
    End Using
  End Function

  Public Function ValidSettings() As Boolean
    ' A Port of 0 counts as unset. Username and password are not required.
    If String.IsNullOrEmpty(Server) OrElse Port = 0 OrElse String.IsNullOrEmpty(FromAddress) Then Return False
    Return True
  End Function

#End Region

End Class
