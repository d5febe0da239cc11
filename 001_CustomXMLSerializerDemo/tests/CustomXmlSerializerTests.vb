''' <summary>
''' Round-trips Buyer objects, question arrays and mixed lists through CustomXmlSerializer and
''' compares what comes back with what went in. PriceQuestion and DemoBuyer build the sample data,
''' and AssertSameBuyer compares buyers question by question. Reads go through text, temporary files
''' or Buyer's own IXmlSerializable methods. Each temporary file is deleted in a Finally block, and
''' the one test that switches the thread culture restores it the same way.
''' </summary>
Public Class CustomXmlSerializerTests

    ''' <summary>
    ''' The first question of Example.CreateBuyer, which ArrayTest uses too.
    ''' </summary>
    Private Shared Function PriceQuestion() As Profile.Question
        Dim question As New Profile.Question
        question.Identifier = 1
        question.Text = "Target Price Range"
        question.Type = QuestionTypes.SelectOne
        question.Options = New ArrayList(New String() {"$200,000 - $250,000", "$500,000 or More"})
        ' Items of mixed types sit under a declared type of Object, so each is written with a type
        ' attribute and comes back as String, Int32 and Double, as the file test checks.
        question.OtherOptions = New ArrayList(New Object() {"Test", 1, 1.1})
        ' New String(2) makes three slots, so index 2 stays Nothing and must come back as Nothing
        ' through the null attribute.
        question.TestArray = New String(2) {}
        question.TestArray(0) = "Test Array 1"
        question.TestArray(1) = "Test Array 2"
        Return question
    End Function

    Private Shared Function DemoBuyer() As Buyer
        Dim person As New Buyer
        person.Identifier = 24
        person.Name = "Sam Sample"
        person.EMailAddress = "SamSample@buyers.example"
        person.PhoneNumber = "555-0100"
        person.Questionnaire.Questions.Add(PriceQuestion())
        Dim style As New Profile.Question
        style.Identifier = 2
        style.Type = QuestionTypes.SelectMany
        style.Options = New ArrayList(New String() {"Modern", "Gothic"})
        person.Questionnaire.Questions.Add(style)
        ' This question sets no Options, so it is written as a null element and read back as
        ' Nothing.
        Dim requests As New Profile.Question
        requests.Identifier = 3
        requests.Text = "Special Requests"
        person.Questionnaire.Questions.Add(requests)
        Return person
    End Function

    Private Shared Sub AssertSameBuyer(ByVal expected As Buyer, ByVal actual As Buyer)
        Assert.Equal(expected.Identifier, actual.Identifier)
        Assert.Equal(expected.Name, actual.Name)
        Assert.Equal(expected.EMailAddress, actual.EMailAddress)
        Assert.Equal(expected.PhoneNumber, actual.PhoneNumber)
        Assert.Equal(expected.Questionnaire.Questions.Count, actual.Questionnaire.Questions.Count)
        For index As Integer = 0 To expected.Questionnaire.Questions.Count - 1
            Dim question As Profile.Question = expected.Questionnaire.Questions(index)
            Dim read As Profile.Question = actual.Questionnaire.Questions(index)
            Assert.Equal(question.Identifier, read.Identifier)
            Assert.Equal(question.Text, read.Text)
            Assert.Equal(question.Type, read.Type)
            ' Assert.Equal compares lists and arrays item by item, so order and Nothing entries
            ' both count.
            Assert.Equal(question.Options, read.Options)
            Assert.Equal(question.OtherOptions, read.OtherOptions)
            Assert.Equal(question.TestArray, read.TestArray)
        Next
    End Sub

    <Fact>
    Public Sub WriteText_ReadXml_RebuildsTheQuestionArray()
        ' Bounds of 9 give a 10 by 10 array, so the one filled slot leaves 99 Nothing items, each
        ' written as a null Item.
        Dim questions(9, 9) As Profile.Question
        questions(1, 1) = PriceQuestion()
        Dim serializer As New CustomXmlSerializer
        Dim text As StringBuilder = serializer.WriteText(questions)

        ' The one-by-one array passed in is ignored: the root carries a type attribute naming the
        ' array type, so ReadValue goes to ReadArray and builds a new 10 by 10 array from the
        ' lengths attribute.
        Dim read As Profile.Question(,) = DirectCast(serializer.ReadXml(text, New Profile.Question(0, 0) {}), Profile.Question(,))

        Assert.Equal(10, read.GetLength(0))
        Assert.Equal(10, read.GetLength(1))
        Assert.Equal("Target Price Range", read(1, 1).Text)
        Assert.Equal(New String() {"Test Array 1", "Test Array 2", Nothing}, read(1, 1).TestArray)
        Assert.Equal(99, read.Cast(Of Profile.Question)().Count(Function(question) question Is Nothing))
    End Sub

    <Fact>
    Public Sub WriteFile_ReadXml_ReadsTheBuyerBack()
        ' GetTempFileName already creates the file, so only overwrite True can write to it.
        Dim fileName As String = Path.GetTempFileName()
        Try
            Dim person As Buyer = DemoBuyer()
            Dim serializer As New CustomXmlSerializer
            serializer.WriteFile(person, fileName, True)

            ' The file starts with an XML declaration, which ReadXml skips with MoveToContent
            ' before reading the root element into the Buyer passed in.
            Dim read As Buyer = DirectCast(serializer.ReadXml(fileName, New Buyer), Buyer)

            AssertSameBuyer(person, read)
            Assert.Equal(New Type() {GetType(String), GetType(Integer), GetType(Double)}, _
                read.Questionnaire.Questions(0).OtherOptions.Cast(Of Object)().Select(Function(item) item.GetType()))
            Assert.Null(read.Questionnaire.Questions(2).Options)
        Finally
            File.Delete(fileName)
        End Try
    End Sub

    <Fact>
    Public Sub Buyer_WriteXml_ReadXml_FillsANewBuyer()
        Dim person As Buyer = DemoBuyer()
        Dim text As New StringBuilder()
        ' Buyer's own WriteXml and ReadXml are used here instead of the serializer's entry points.
        person.WriteXml(New XmlTextWriter(New StringWriter(text)))

        Dim read As New Buyer
        ' The existing instance is filled in place; nothing is returned.
        read.ReadXml(New XmlTextReader(New StringReader(text.ToString())))

        AssertSameBuyer(person, read)
    End Sub

    <Fact>
    Public Sub Arrays_KeepTheirRankLengthsAndOrder()
        Dim numbers(,) As Integer = {{1, 2, 3}, {4, 5, 6}}
        Dim serializer As New CustomXmlSerializer

        ' The numbers are written row by row, 1 to 6; ReadArray steps the last index first, so
        ' after (0,2) it wraps to (1,0) and each number lands where it started.
        Dim read As Object = serializer.ReadXml(serializer.WriteText(numbers), Nothing)

        Assert.Equal(numbers, DirectCast(read, Integer(,)))
    End Sub

    <Fact>
    Public Sub MixedArrayList_KeepsTypesValuesAndNothingWhateverTheCulture()
        Dim items As New ArrayList(New Object() {"Test", 1, Nothing, 1.1, 2.5D, _
            New DateTime(2024, 3, 1, 13, 5, 7, 250), QuestionTypes.SelectMany, New String() {"a", Nothing}})
        Dim serializer As New CustomXmlSerializer
        Dim culture As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Dim text As StringBuilder
        Try
            ' Under de-DE, culture formatting would write 1.1 as "1,1"; the invariant culture in
            ' ToText keeps "1.1", so reading under the restored culture parses the same values.
            Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            text = serializer.WriteText(items)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try

        Dim read As ArrayList = DirectCast(serializer.ReadXml(text, Nothing), ArrayList)

        Assert.Equal(items, read)
        ' Each item's type is compared too; a null element carries no type attribute, so Nothing
        ' maps to Nothing on both sides.
        Assert.Equal(items.Cast(Of Object)().Select(Function(item) If(item Is Nothing, Nothing, item.GetType())), _
            read.Cast(Of Object)().Select(Function(item) If(item Is Nothing, Nothing, item.GetType())))
    End Sub

    <Fact>
    Public Sub ReadOnlyProperty_IsWrittenAndLeftAloneOnReading()
        Dim serializer As New CustomXmlSerializer
        Dim text As String = serializer.WriteText(New Profile.Questionnaire).ToString()
        ' DateCreated is written from its default, DateTime.MinValue, in the round-trip format.
        Assert.Contains("<DateCreated>0001-01-01T00:00:00", text)

        ' Only the XML's year changes; ReadMember skips a property with no public setter, so the
        ' value read stays MinValue.
        Dim read As Profile.Questionnaire = DirectCast(serializer.ReadXml( _
            New StringBuilder(text.Replace("<DateCreated>0001", "<DateCreated>2001")), Nothing), Profile.Questionnaire)

        Assert.Equal(DateTime.MinValue, read.DateCreated)
    End Sub

    <Fact>
    Public Sub WriteFile_ReplacesAFileOnlyWhenOverwriteIsTrue()
        Dim fileName As String = Path.GetTempFileName()
        Try
            Dim serializer As New CustomXmlSerializer
            ' The second Create call replaces the first file's content; the third call uses
            ' CreateNew, which throws on an existing file and leaves "second" in place.
            serializer.WriteFile("first", fileName, True)
            serializer.WriteFile("second", fileName, True)

            Assert.Throws(Of IOException)(Sub() serializer.WriteFile("third", fileName, False))
            ' A bare String root carries a type attribute naming System.String and is read back
            ' through FromText as plain text.
            Assert.Equal("second", serializer.ReadXml(fileName, Nothing))
        Finally
            File.Delete(fileName)
        End Try
    End Sub

End Class
