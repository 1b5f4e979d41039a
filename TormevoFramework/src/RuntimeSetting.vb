''' <summary>
''' Defines an XML-serializable configuration made of a list of named settings. It can load that
''' configuration from a fixed path or write a two-entry sample. XmlSerializer needs the public
''' parameterless constructors and the public fields and properties shown here, both to read
''' RuntimeConfig and to write it. The sample is written to c:\temp\RuntimeConfig.xml, while the
''' loader reads from the Tormevo\RuntimeConfig folder, so the sample must be moved there before it
''' is picked up.
''' </summary>
Public Class RuntimeConfig
    Private mRuntimeSettings As New List(Of RuntimeSetting)

    Public Property RuntimeSettings() As List(Of RuntimeSetting)
        Get
            Return mRuntimeSettings
        End Get
        Set(ByVal value As List(Of RuntimeSetting))
            mRuntimeSettings = value
        End Set
    End Property
End Class

Public Class RuntimeConfigFile
    Public Function GetRuntimeConfigFromFile() As RuntimeConfig
        Try
            Dim configFile As New System.IO.FileInfo("C:\Temp\Tormevo\RuntimeConfig\RuntimeConfig.xml")

            ' A missing file and any read or deserialization error caught below both return
            ' Nothing, so callers cannot tell an absent file from a malformed one.
            If configFile.Exists = False Then
                Return Nothing
            End If

            Dim mySerializer As New System.Xml.Serialization.XmlSerializer(GetType(RuntimeConfig))

            '. To read the file, create a FileStream. 
            Using myFilestream As New System.IO.StreamReader(configFile.FullName)

                '. Call the Deserialize method and cast to the object type. 
                Dim RuntimeConfig As RuntimeConfig = CType(mySerializer.Deserialize(myFilestream), RuntimeConfig)
                myFilestream.Close()

                Return RuntimeConfig
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Sub BuildSampleFile()
        Dim runtimeConfig As New RuntimeConfig
        Dim runtimeSetting As New RuntimeSetting
        runtimeSetting.SettingName = "RuntimeSetting1"
        runtimeConfig.RuntimeSettings.Add(runtimeSetting)

        Dim runtimeSetting2 As New RuntimeSetting
        runtimeSetting2.SettingName = "RuntimeSetting2"
        runtimeConfig.RuntimeSettings.Add(runtimeSetting2)

        Dim mySerializer As New System.Xml.Serialization.XmlSerializer(GetType(RuntimeConfig))
        '. To write to the file, create a FileStream. 
        Dim myFilestream As New System.IO.StreamWriter("c:\temp\RuntimeConfig.xml")

        mySerializer.Serialize(myFilestream, runtimeConfig)
        myFilestream.Close()
    End Sub
End Class

Public Class RuntimeSetting
    ''' <summary>
    ''' These defaults are written into the sample file for every setting. They also remain in place
    ''' for any element missing from a loaded file.
    ''' </summary>
    Public SettingName As String = "SettingName"
    Public AppliesToUser As String = "*"
    Public Active As Boolean = True
    Public Value As String = "Value"
End Class
