' Part of the Inventor stand-in (see Application.vb).
Namespace Inventor
    ''' <summary>
    ''' Base of the stand-in's collections: items by 1-based index or by name, as in Inventor. Item
    ''' throws when no item fits.
    ''' </summary>
    Public Class ItemsCollection(Of T)
        Implements IEnumerable(Of T)

        Protected ReadOnly Items As New List(Of T)
        Private ReadOnly Key As Func(Of T, String)

        ''' <param name="key">Gives the name an item is found by.</param>
        Public Sub New(key As Func(Of T, String))
            Me.Key = key
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Object) As T
            Get
                If TypeOf index Is String Then
                    For Each candidate As T In Items
                        If Key(candidate) = CStr(index) Then Return candidate
                    Next
                    Throw New ArgumentException($"No item named {index}.")
                End If
                Return Items(CInt(index) - 1)
            End Get
        End Property

        ''' <summary>Host side: puts an item at the end of the collection.</summary>
        Public Function Add(item As T) As T
            Items.Add(item)
            Return item
        End Function

        ''' <summary>Puts a new item last; throws when its name is taken, as Inventor does.</summary>
        Protected Function AddNew(item As T) As T
            If Items.Any(Function(i) Key(i) = Key(item)) Then
                Throw New ArgumentException($"{Key(item)} is already there.")
            End If
            Return Add(item)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Items.GetEnumerator()
        End Function

        Private Function GetEnumeratorUntyped() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace
