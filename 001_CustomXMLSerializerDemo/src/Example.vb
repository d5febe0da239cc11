' Runs XML round trips through CustomXmlSerializer when the form loads, then ends the program.
' Load first writes a 10 by 10 array of Question objects to text and reads it back. It then builds
' a Buyer with three questions, saves it to Example.xml in the current directory, reloads that
' file and saves it again. Finally it writes the reloaded Buyer through its own WriteXml into a
' string and reads that string into a fresh Buyer with ReadXml. Message boxes show each stage and
' the generated XML.
Imports System.IO
Imports System.Xml
Imports System.Text

Public Class Example
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment; Run shows the form, and its Load handler
    ''' does all the work.
    ''' </summary>
    <System.STAThread()> Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New Example())
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub Example_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call ArrayTest()

        Dim Person As Buyer = CreateBuyer()

        'TEST: Save the file
        Call SaveBuyer(Person)

        ' Changes the in-memory buyer after the file was written, so the buyer that GetBuyer
        ' returns next reflects the saved file, not this edit.
        Person.Questionnaire.Questions.Item(0).TestArray = New String(0) {}

        ' If Example.xml is missing, GetBuyer returns an empty Buyer, and that empty buyer is
        ' saved next.
        Person = GetBuyer()
        Call SaveBuyer(Person)

        MsgBox("Begin Serialization")
        ' The XmlTextWriter writes into a StringWriter over this StringBuilder, so WriteXml output
        ' collects in SB_Text.
        Dim SB_Text As New StringBuilder()
        Dim SW_Text As New StringWriter(SB_Text)
        Dim XML_Text As New XmlTextWriter(SW_Text)
        Person.WriteXml(XML_Text)
        MsgBox(SB_Text.ToString, MsgBoxStyle.OkOnly, "Serialization Completed")

        MsgBox("Begin Deserialization")
        ' A new Buyer ensures ReadXml fills an object with no leftover state.
        Person = New Buyer
        Dim S_Text As New StringReader(SB_Text.ToString)
        Dim XTR_Text As New XmlTextReader(S_Text)
        Person.ReadXml(XTR_Text)
        MsgBox("Deserialization Completed")


        End
    End Sub

    Private Sub ArrayTest()
        Const UpperX As Integer = 9
        Const UpperY As Integer = 9
        ' Bounds 9 and 9 give indexes 0 to 9 in each dimension, 100 slots; only (1,1) is filled
        ' and the rest stay Nothing.
        Dim QuestionArray(UpperX, UpperY) As Profile.Question

        Dim AQuestion As New CustomXMLSerializer_Demo.Profile.Question
        With AQuestion
            .Identifier = 1
            .Text = "Target Price Range"
            .Tip = "Select the price range that you are able/willing to pay for a new home"
            .Type = QuestionTypes.SelectOne
            .Options = New ArrayList()
            .Options.Add("$200,000 - $250,000")
            .Options.Add("$250,000 - $300,000")
            .Options.Add("$300,000 - $500,000")
            .Options.Add("$500,000 or More")
            .OtherOptions = New ArrayList()
            .OtherOptions.Add("Test")
            ' OtherOptions mixes a String, an Integer and a Double to test entries of different
            ' types.
            .OtherOptions.Add(1)
            .OtherOptions.Add(1.1)
            ' New String(2) sets the upper bound to 2, so there are three elements; the third
            ' stays Nothing.
            .TestArray = New String(2) {}
            .TestArray(0) = "Test Array 1"
            .TestArray(1) = "Test Array 2"
        End With
        QuestionArray(1, 1) = AQuestion
        Dim X As New CustomXmlSerializer
        Dim AText As StringBuilder = X.WriteText(QuestionArray)
        MsgBox(AText.ToString)

        ' ReadXml receives a 1 by 1 array of the same element type; the result is cast to Array.
        ReDim QuestionArray(0, 0)
        Dim NewArray As Array = DirectCast(X.ReadXml(AText, QuestionArray), Array)

    End Sub

    ''' <summary>
    ''' Each of the three questions uses a different QuestionTypes value; only the first sets
    ''' OtherOptions and TestArray.
    ''' </summary>
    Private Function CreateBuyer() As Buyer
        Dim Person As New Buyer
        With Person
            .Identifier = 24
            .Name = "Sam Sample"
            .EMailAddress = "SamSample@buyers.example"
            .PhoneNumber = "555-0100"
            .Example = "Test Friend"
        End With

        Dim AQuestion As New CustomXMLSerializer_Demo.Profile.Question
        With AQuestion
            .Identifier = 1
            .Text = "Target Price Range"
            .Tip = "Select the price range that you are able/willing to pay for a new home"
            .Type = QuestionTypes.SelectOne
            .Options = New ArrayList()
            .Options.Add("$200,000 - $250,000")
            .Options.Add("$250,000 - $300,000")
            .Options.Add("$300,000 - $500,000")
            .Options.Add("$500,000 or More")
            .OtherOptions = New ArrayList()
            .OtherOptions.Add("Test")
            .OtherOptions.Add(1)
            .OtherOptions.Add(1.1)
            .TestArray = New String(2) {}
            .TestArray(0) = "Test Array 1"
            .TestArray(1) = "Test Array 2"
        End With
        Person.Questionnaire.Questions.Add(AQuestion)

        AQuestion = New CustomXMLSerializer_Demo.Profile.Question
        With AQuestion
            .Identifier = 2
            .Text = "Building Style"
            .Tip = "Identify the styles that you like"
            .Type = QuestionTypes.SelectMany
            .Options = New ArrayList()
            .Options.Add("Modern")
            .Options.Add("Gothic")
            .Options.Add("European")
            .Options.Add("Spanish")
            .Options.Add("Colonial")
        End With
        Person.Questionnaire.Questions.Add(AQuestion)

        AQuestion = New CustomXMLSerializer_Demo.Profile.Question
        With AQuestion
            .Identifier = 3
            .Text = "Special Requests"
            .Tip = "Document any additional needs/wants that we should consider"
            .Type = QuestionTypes.Text
        End With
        Person.Questionnaire.Questions.Add(AQuestion)

        Return Person
    End Function

    Private Function GetBuyer() As Buyer
        Dim Person As New Buyer

        ' Same path that SaveBuyer writes to, built by appending a backslash and the file name to
        ' the current directory.
        If File.Exists(Environment.CurrentDirectory + "\Example.xml") Then
            Dim X As New CustomXmlSerializer
            Person = DirectCast(X.ReadXml(Environment.CurrentDirectory + "\Example.xml", Person), Buyer)
        End If
        Return Person
    End Function

    Private Sub SaveBuyer(ByVal Person As Buyer)
        Dim X As New CustomXmlSerializer
        X.WriteFile(Person, Environment.CurrentDirectory + "\Example.xml", True)
    End Sub

End Class

#Region " Enumerations "
Public Enum QuestionTypes
    Text = 0
    SelectOne = 1
    SelectMany = 2
End Enum

Public Enum QuestionnaireState
    Created = 0
    WaitingResponse = 1
    Updating = 2
    Assigned = 3
    Reviewing = 4
    Completed = 5
    Cancelled = 6
End Enum

Public Enum SerializationMethod
    Shallow = 0
    Deep = 1
End Enum
#End Region
