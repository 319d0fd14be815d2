Imports System.IO
Imports System.Xml.Serialization
''' <summary>
''' Carries an object to and from an XML file by XmlSerializer (its public fields).
''' </summary>
Public Class XmlText
	Public Shared Function ReadXmlFile(ByVal type As Type, ByVal path As String) As Object
		Using reader As New StreamReader(path)
			Return New XmlSerializer(type).Deserialize(reader)
		End Using
	End Function
	Public Shared Sub WriteXmlFile(ByVal obj As Object, ByVal path As String)
		Using writer As New StreamWriter(path)
			Call New XmlSerializer(obj.GetType()).Serialize(writer, obj)
		End Using
	End Sub
End Class
