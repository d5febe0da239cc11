' Question stores one questionnaire item: an identifier, text, tip, type and two option lists.
' Options and OtherOptions stay Nothing until a caller assigns a list. TestArray2 gives property
' access to the public OtherOptions field, so both names read and write the same ArrayList.
Namespace Profile
    Public Class Question

#Region " Member Variables "
        Dim _Identifier As Integer
        Dim _Text As String
        Dim _Tip As String
        Dim _Type As QuestionTypes
        ''' <summary>
        ''' Starts as Nothing, so Options returns Nothing until a list is assigned.
        ''' </summary>
        Dim _Options As ArrayList
        ''' <summary>
        ''' The TestArray2 property reads and writes this same field, so a change through either
        ''' name shows up in the other.
        ''' </summary>
        Public OtherOptions As ArrayList
        ''' <summary>
        ''' Each new Question gets its own one-element array.
        ''' </summary>
        Public TestArray As String() = {"Example of Data that Serializes but Does Not Deserialize"}
#End Region

#Region " Public Interface "
        Public Property Identifier() As Integer
            Get
                Return _Identifier
            End Get
            Set(ByVal Value As Integer)
                _Identifier = Value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return _Text
            End Get
            Set(ByVal Value As String)
                _Text = Value
            End Set
        End Property

        Public Property Tip() As String
            Get
                Return _Tip
            End Get
            Set(ByVal Value As String)
                _Tip = Value
            End Set
        End Property

        Public Property Type() As QuestionTypes
            Get
                Return _Type
            End Get
            Set(ByVal Value As QuestionTypes)
                _Type = Value
            End Set
        End Property

        Public Property Options() As ArrayList
            Get
                Return _Options
            End Get
            Set(ByVal Value As ArrayList)
                _Options = Value
            End Set
        End Property

        Public Property TestArray2() As ArrayList
            Get
                Return OtherOptions
            End Get
            Set(ByVal Value As ArrayList)
                OtherOptions = Value
            End Set
        End Property
#End Region

    End Class
End Namespace
