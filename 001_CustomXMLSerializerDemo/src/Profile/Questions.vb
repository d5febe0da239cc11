' Questions is a typed list of Question built on CollectionBase. Items can be found by position,
' or by identifier given as a string.
Namespace Profile
    Public Class Questions
        Inherits System.Collections.CollectionBase

#Region " Public Interface "
        Public Sub Add(ByVal value As Question)
            MyBase.List.Add(value)
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Question
            Get
                Return CType(MyBase.List(Index), Question)
            End Get
        End Property

        ''' <summary>
        ''' A linear scan that turns each integer Identifier into text and compares it ignoring
        ''' case. It returns the first match or Nothing. For example, "7" finds Identifier 7, but
        ''' "07" does not.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Identifier As String) As Question
            Get
                Dim QuestionItem As Question
                For Each QuestionItem In Me
                    If String.Compare(QuestionItem.Identifier.ToString(), Identifier, True) = 0 Then
                        Return QuestionItem
                    End If
                Next

                Return Nothing
            End Get
        End Property
#End Region

    End Class
End Namespace
