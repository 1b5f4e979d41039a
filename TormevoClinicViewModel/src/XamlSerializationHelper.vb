' Converts object graphs to XAML text and back using System.Xaml's XamlServices. Dictionaries are
' saved the same way as any other object.
Imports System.Xaml
Imports System.IO

Public Class XamlSerializationHelper
    Public Shared Function ObjectGraphtoXaml(passedobject As Object) As String
        Return XamlServices.Save(passedobject)
    End Function

    Public Shared Function XamlToObject(passedXamlString As String) As Object
        ' Nothing input returns Nothing. Otherwise the text is encoded as UTF-8 into a memory
        ' stream, which is rewound to position 0 so that Load reads the whole document.
        If passedXamlString Is Nothing Then
            Return Nothing
        End If
        Dim ms As New MemoryStream
        Dim utf As New System.Text.UTF8Encoding
        Dim byteData() As Byte = utf.GetBytes(passedXamlString)
        ms.Write(byteData, 0, byteData.Length)
        ms.Position = 0
        Dim PassedObject = XamlServices.Load(ms)
        ms.Close()
        Return PassedObject
    End Function

    Public Shared Function ObjectDectionaryToXaml(ByVal PassedObjectDictionary As Dictionary(Of String, Object)) As String
        Return XamlServices.Save(PassedObjectDictionary)
    End Function
End Class
