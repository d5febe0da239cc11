' Response links one Question, fixed when the object is built, to an ArrayList of answers. Value
' treats the first answer as the response's single value.
Namespace Profile
    Public Class Response

#Region " Member Variables "
        Dim _Answers As New ArrayList
        Dim _Question As Question
#End Region

#Region " Construction "
        Public Sub New(ByVal question As Question)
            _Question = question
        End Sub
#End Region

#Region " Public Interface "
        ''' <summary>
        ''' Value reads Count on this list, so it must not be Nothing when Value is used.
        ''' </summary>
        Public Property Answers() As ArrayList
            Get
                Return _Answers
            End Get
            Set(ByVal Value As ArrayList)
                _Answers = Value
            End Set
        End Property

        ''' <summary>
        ''' The getter returns Nothing for an empty list. The setter overwrites slot 0 or appends:
        ''' setting Value twice on an empty list leaves Count at 1, and later answers stay as they
        ''' are.
        ''' </summary>
        Public Property Value() As String
            Get
                If _Answers.Count > 0 Then
                    Return CStr(_Answers(0))
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal Value As String)
                If _Answers.Count > 0 Then
                    _Answers(0) = Value
                Else
                    _Answers.Add(Value)
                End If
            End Set
        End Property

        Public ReadOnly Property Question() As Question
            Get
                Return _Question
            End Get
        End Property
#End Region

    End Class
End Namespace
