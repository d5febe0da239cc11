' Questionnaire groups a Questions collection and a Responses collection with an identifier,
' dates, a state and a change count. Both collections are created along with the instance, so a
' new Questionnaire has empty lists and not Nothing. No member updates DateModified or ChangeCount
' by itself, so callers set them.
Namespace Profile
    Public Class Questionnaire

#Region " Member Variables "
        Dim _Questions As New Questions
        Dim _Responses As New Responses
        Dim _Identifier As Integer
        ''' <summary>
        ''' DateCreated is read-only and no member here assigns this field, so it reads as the
        ''' default DateTime.
        ''' </summary>
        Dim _DateCreated As DateTime
        Dim _DateModified As DateTime
        Dim _State As QuestionnaireState
        Dim _ChangeCount As Integer
#End Region

#Region " Public Interface "
        ''' <summary>
        ''' The setter replaces the whole collection, and it accepts Nothing.
        ''' </summary>
        Public Property Questions() As Questions
            Get
                Return _Questions
            End Get
            Set(ByVal Value As Questions)
                _Questions = Value
            End Set
        End Property

        ''' <summary>
        ''' Replacing Responses does not change Questions; each collection is assigned on its own.
        ''' </summary>
        Public Property Responses() As Responses
            Get
                Return _Responses
            End Get
            Set(ByVal Value As Responses)
                _Responses = Value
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

        Public ReadOnly Property DateCreated() As DateTime
            Get
                Return _DateCreated
            End Get
        End Property

        Public Property DateModified() As DateTime
            Get
                Return _DateModified
            End Get
            Set(ByVal Value As DateTime)
                _DateModified = Value
            End Set
        End Property

        Public Property State() As QuestionnaireState
            Get
                Return _State
            End Get
            Set(ByVal Value As QuestionnaireState)
                _State = Value
            End Set
        End Property

        Public Property ChangeCount() As Integer
            Get
                Return _ChangeCount
            End Get
            Set(ByVal Value As Integer)
                _ChangeCount = Value
            End Set
        End Property
#End Region

    End Class
End Namespace
