''' <summary>
''' Writes an object graph as XML and reads it back by reflection: an object as its public instance
''' fields and public readable properties that take no index, an IList as its items, an array of any
''' rank as its lengths and items, simple values as culture-invariant text, and Nothing marked in its
''' place. A value's type is written wherever it is not the declared type. A class's own
''' IXmlSerializable methods are never called, so Buyer can hand itself in from its own.
''' </summary>
Public Class CustomXmlSerializer

    Const Members As BindingFlags = BindingFlags.Public Or BindingFlags.Instance

#Region " Writing "
    Public Function WriteText(ByVal obj As Object) As StringBuilder
        Dim text As New StringBuilder()
        Dim writer As New XmlTextWriter(New StringWriter(text))
        writer.Formatting = Formatting.Indented
        WriteXml(obj, writer, Nothing)
        Return text
    End Function

    ''' <summary>
    ''' With overwrite False an existing file is left as it is and an IOException is thrown.
    ''' </summary>
    Public Sub WriteFile(ByVal obj As Object, ByVal fileName As String, ByVal overwrite As Boolean)
        Using stream As New FileStream(fileName, If(overwrite, FileMode.Create, FileMode.CreateNew))
            Dim writer As New XmlTextWriter(stream, Encoding.UTF8)
            writer.Formatting = Formatting.Indented
            writer.WriteStartDocument()
            WriteXml(obj, writer, Nothing)
        End Using
    End Sub

    ''' <summary>
    ''' Writes obj as one element, named elementName, or after obj's type where that is Nothing.
    ''' </summary>
    Public Sub WriteXml(ByVal obj As Object, ByVal writer As XmlWriter, ByVal elementName As String)
        If elementName Is Nothing Then
            elementName = XmlConvert.EncodeLocalName(If(obj Is Nothing, GetType(Object), obj.GetType()).Name)
        End If
        WriteValue(writer, elementName, obj, GetType(Object))
        writer.Flush()
    End Sub

    Private Sub WriteValue(ByVal writer As XmlWriter, ByVal name As String, ByVal value As Object, ByVal declaredType As Type)
        writer.WriteStartElement(name)
        If value Is Nothing Then
            writer.WriteAttributeString("null", "true")
        Else
            Dim valueType As Type = value.GetType()
            If valueType IsNot declaredType Then writer.WriteAttributeString("type", valueType.FullName)

            If TypeOf value Is Array Then
                Dim items As Array = DirectCast(value, Array)
                Dim lengths(items.Rank - 1) As String
                For dimension As Integer = 0 To items.Rank - 1
                    lengths(dimension) = items.GetLength(dimension).ToString(CultureInfo.InvariantCulture)
                Next
                writer.WriteAttributeString("lengths", String.Join(",", lengths))
                ' For Each visits the items with the last index changing fastest, as ReadArray sets them.
                For Each item As Object In items
                    WriteValue(writer, "Item", item, valueType.GetElementType())
                Next
            ElseIf TypeOf value Is IList Then
                For Each item As Object In DirectCast(value, IList)
                    WriteValue(writer, "Item", item, GetType(Object))
                Next
            ElseIf IsSimple(valueType) Then
                writer.WriteString(ToText(value))
            Else
                For Each field As FieldInfo In valueType.GetFields(Members)
                    WriteValue(writer, field.Name, field.GetValue(value), field.FieldType)
                Next
                For Each member As PropertyInfo In valueType.GetProperties(Members)
                    If member.GetGetMethod() IsNot Nothing AndAlso member.GetIndexParameters().Length = 0 Then
                        WriteValue(writer, member.Name, member.GetValue(value, Nothing), member.PropertyType)
                    End If
                Next
            End If
        End If
        writer.WriteEndElement()
    End Sub
#End Region

#Region " Reading "
    Public Function ReadXml(ByVal xml As StringBuilder, ByVal obj As Object) As Object
        Return ReadXml(New XmlTextReader(New StringReader(xml.ToString())), obj)
    End Function

    Public Function ReadXml(ByVal fileName As String, ByVal obj As Object) As Object
        Using stream As FileStream = File.OpenRead(fileName)
            Return ReadXml(New XmlTextReader(stream), obj)
        End Using
    End Function

    ''' <summary>
    ''' Reads one element and fills obj from it, or a new instance where obj is Nothing. An array
    ''' is rebuilt from the XML, so the caller must use the returned value.
    ''' </summary>
    Public Function ReadXml(ByVal reader As XmlReader, ByVal obj As Object) As Object
        Dim document As New XmlDocument()
        document.PreserveWhitespace = True
        reader.MoveToContent()
        Return ReadValue(DirectCast(document.ReadNode(reader), XmlElement), GetType(Object), obj)
    End Function

    Private Function ReadValue(ByVal element As XmlElement, ByVal declaredType As Type, ByVal target As Object) As Object
        If element.GetAttribute("null") = "true" Then Return Nothing
        Dim valueType As Type = declaredType
        If element.HasAttribute("type") Then valueType = FindType(element.GetAttribute("type"))

        If valueType.IsArray Then Return ReadArray(element, valueType.GetElementType())
        If IsSimple(valueType) Then Return FromText(element.InnerText, valueType)
        If target Is Nothing Then target = Activator.CreateInstance(valueType)
        For Each child As XmlElement In element.SelectNodes("*")
            If TypeOf target Is IList Then
                DirectCast(target, IList).Add(ReadValue(child, GetType(Object), Nothing))
            Else
                ReadMember(target, child)
            End If
        Next
        Return target
    End Function

    ''' <summary>
    ''' Sets the field or property named by the element. A read-only property is left alone.
    ''' </summary>
    Private Sub ReadMember(ByVal target As Object, ByVal element As XmlElement)
        Dim field As FieldInfo = target.GetType().GetField(element.Name, Members)
        If field IsNot Nothing Then
            field.SetValue(target, ReadValue(element, field.FieldType, Nothing))
            Return
        End If
        Dim member As PropertyInfo = target.GetType().GetProperty(element.Name, Members)
        If member IsNot Nothing AndAlso member.GetSetMethod() IsNot Nothing Then
            member.SetValue(target, ReadValue(element, member.PropertyType, Nothing), Nothing)
        End If
    End Sub

    Private Function ReadArray(ByVal element As XmlElement, ByVal elementType As Type) As Array
        Dim lengths() As Integer = Array.ConvertAll(element.GetAttribute("lengths").Split(","c), _
            Function(length As String) Integer.Parse(length, CultureInfo.InvariantCulture))
        Dim items As Array = Array.CreateInstance(elementType, lengths)
        Dim indices(lengths.Length - 1) As Integer
        For Each child As XmlElement In element.SelectNodes("*")
            items.SetValue(ReadValue(child, elementType, Nothing), indices)
            For dimension As Integer = lengths.Length - 1 To 0 Step -1
                indices(dimension) += 1
                If indices(dimension) < lengths(dimension) Then Exit For
                indices(dimension) = 0
            Next
        Next
        Return items
    End Function

    ''' <summary>
    ''' Finds a type written by its full name in the assemblies that are loaded.
    ''' </summary>
    Private Shared Function FindType(ByVal name As String) As Type
        For Each loaded As [Assembly] In AppDomain.CurrentDomain.GetAssemblies()
            Dim found As Type = loaded.GetType(name)
            If found IsNot Nothing Then Return found
        Next
        Return Type.GetType(name, True)
    End Function
#End Region

#Region " Simple Values "
    Private Shared Function IsSimple(ByVal type As Type) As Boolean
        Return type.IsPrimitive OrElse type.IsEnum OrElse type Is GetType(String) OrElse _
            type Is GetType(Decimal) OrElse type Is GetType(DateTime)
    End Function

    Private Shared Function ToText(ByVal value As Object) As String
        If TypeOf value Is DateTime Then Return DirectCast(value, DateTime).ToString("o", CultureInfo.InvariantCulture)
        If TypeOf value Is Double OrElse TypeOf value Is Single Then
            Return DirectCast(value, IFormattable).ToString("R", CultureInfo.InvariantCulture)
        End If
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function FromText(ByVal text As String, ByVal type As Type) As Object
        If type.IsEnum Then Return [Enum].Parse(type, text)
        If type Is GetType(DateTime) Then Return DateTime.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
        Return Convert.ChangeType(text, type, CultureInfo.InvariantCulture)
    End Function
#End Region

End Class
