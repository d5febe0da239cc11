' Responses is a typed list of Response built on CollectionBase. Add accepts a Response, and the
' indexer casts back by position.
Namespace Profile
    Public Class Responses
        Inherits System.Collections.CollectionBase

#Region " Public Interface "
        Public Sub Add(ByVal value As Response)
            MyBase.List.Add(value)
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Response
            Get
                Return CType(MyBase.List(Index), Response)
            End Get
        End Property
#End Region

    End Class
End Namespace
