' Buyer holds a customer's identifier, name, e-mail, phone and questionnaire, and leaves its XML
' form to CustomXmlSerializer. When XmlSerializer meets a Buyer it calls the IXmlSerializable
' members below instead of mapping the fields itself. ReadXml and WriteXml each build a new
' CustomXmlSerializer and pass it this instance, so no serializer state carries over between
' calls. The Questionnaire getter makes sure a Questionnaire object is always there to read from
' or fill.
Imports System.Xml.Schema
Imports System.Xml
Imports System.Xml.Serialization
Imports CustomXMLSerializer_Demo.Profile

<Serializable()> _
Public Class Buyer
    Implements IXmlSerializable

#Region " Member Variables "
    Dim _Identifier As Integer
    Dim _Name As String
    Dim _Email As String
    Dim _Phone As String
    Dim _Questionnaire As Profile.Questionnaire
    Dim _Example As String
#End Region

#Region " Public Interface "
    Friend Property Example() As String
        Get
            Return _Example
        End Get
        Set(ByVal Value As String)
            _Example = Value
        End Set
    End Property
    
    Public Property Identifier() As Integer
        Get
            Return _Identifier
        End Get
        Set(ByVal Value As Integer)
            _Identifier = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Public Property EMailAddress() As String
        Get
            Return _Email
        End Get
        Set(ByVal Value As String)
            _Email = Value
        End Set
    End Property

    Public Property PhoneNumber() As String
        Get
            Return _Phone
        End Get
        Set(ByVal Value As String)
            _Phone = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter creates an empty Questionnaire on first read, and again after a setter stores
    ''' Nothing, so it never returns Nothing.
    ''' </summary>
    Public Property Questionnaire() As Profile.Questionnaire
        Get
            If _Questionnaire Is Nothing Then
                _Questionnaire = New Profile.Questionnaire
            End If
            Return _Questionnaire
        End Get
        Set(ByVal Value As Profile.Questionnaire)
            _Questionnaire = Value
        End Set
    End Property

    Public Property PreferredPlans As Object
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)

        End Set
    End Property

    Public Property SelectedPlan As Object
        Get
            Return Nothing
        End Get
        Set(ByVal value As Object)

        End Set
    End Property
#End Region

#Region " IXmlSerializable Implementation "
    ''' <summary>
    ''' The IXmlSerializable contract expects GetSchema to return Nothing, so XmlSerializer supplies
    ''' no schema for this type.
    ''' </summary>
    Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
        Return Nothing
    End Function

    Public Sub ReadXml(ByVal reader As System.Xml.XmlReader) Implements IXmlSerializable.ReadXml
        Dim cs As New CustomXmlSerializer()
        ' The serializer fills this existing instance from the reader.
        cs.ReadXml(reader, Me)
    End Sub

    Public Sub WriteXml(ByVal writer As System.Xml.XmlWriter) Implements IXmlSerializable.WriteXml
        Dim cs As New CustomXmlSerializer()
        ' Writing starts from this instance and goes to the writer supplied by XmlSerializer.
        cs.WriteXml(Me, writer, Nothing)
    End Sub
#End Region

End Class
