' Builds an XML document shaped as submissions > submission, in the namespace the caller passes.
' The submission element first gets one child for each FNS798DataForm property that carries a
' FormRendering attribute, sorted by that attribute's order. It then gets a submissionData element
' with one formCell for each data point. Because reflection drives the header, a new attributed
' property on the form adds an element with no change here.
Imports System.Xml

Public Class FNS798XmlGenerator

#Region "Public Methods"
    Public Function CreateXml(form As FNS798DataForm, documentNamespace As String) As XmlDocument

        Dim document As XmlDocument = New XmlDocument()
        Dim rootElement As XmlElement = document.AppendChild(document.CreateElement("submissions", documentNamespace))
        Dim submissionElement As XmlElement = rootElement.AppendChild(document.CreateElement("submission", documentNamespace))

        ' The format is determined from the FormRendering attribute and the property
        Dim PropertyAndAttributeTuples = From p As Reflection.PropertyInfo In GetType(FNS798DataForm).GetProperties() Let attr = p.GetCustomAttributes(GetType(Framework.FormRenderingAttribute), True) Where attr.Length = 1 Select New With {.Property = p, .Attribute = TryCast(attr.First(), Framework.FormRenderingAttribute)}
        ' The sort is ascending by Order. For example, 10 (submissionId) comes before 20
        ' (submissionTimestamp), whatever order reflection returns the properties in.
        For Each propertyAndAttribute In PropertyAndAttributeTuples.OrderBy(Function(item) item.Attribute.Order)
            Dim element As XmlElement = submissionElement.AppendChild(document.CreateElement(propertyAndAttribute.Attribute.ElementName, documentNamespace))
            ' ToString is called on each value, so every attributed property must be set before
            ' calling this. A property left as Nothing raises an exception here.
            element.InnerText = propertyAndAttribute.Property.GetValue(form, Nothing).ToString()
        Next propertyAndAttribute

        ' The child data points are rendered in order.
        Dim submissionDataElement As XmlElement = submissionElement.AppendChild(document.CreateElement("submissionData", documentNamespace))
        ' Each point becomes a formCell holding formCellId followed by value, and the cells follow
        ' the order of the form's list.
        For Each point As Framework.DataPoint In form.DataPoints
            Dim formCellElement As XmlElement = submissionDataElement.AppendChild(document.CreateElement("formCell", documentNamespace))
            Dim formCellIdElement As XmlElement = formCellElement.AppendChild(document.CreateElement("formCellId", documentNamespace))
            formCellIdElement.InnerText = point.Identifier
            Dim valueElement As XmlElement = formCellElement.AppendChild(document.CreateElement("value", documentNamespace))
            valueElement.InnerText = point.Value
        Next point

        Return document
    End Function
#End Region

End Class
