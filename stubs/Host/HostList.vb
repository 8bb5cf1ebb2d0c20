' Stand-in for the host application's object model, not the real host: the shared base of its
' collection classes (the item list, enumeration, Count and a 1-based default Item).

Namespace Mindjet.MindManager.Interop

    ''' <summary>A collection over a list of items; enumerates a snapshot unless made live.</summary>
    Public MustInherit Class HostList_(Of T)
        Implements IEnumerable(Of T)

        Friend ReadOnly m__Items As List(Of T)
        Private ReadOnly b__Live As Boolean

        ''' <summary>m_Items is used as it is (a new empty list without it); b_Live enumerates the list itself, not a copy.</summary>
        Friend Sub New(Optional m_Items As List(Of T) = Nothing, Optional b_Live As Boolean = False)
            m__Items = If(m_Items, New List(Of T)())
            b__Live = b_Live
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return If(b__Live, m__Items, m__Items.ToList()).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function

    End Class

    ''' <summary>A collection with Count.</summary>
    Public MustInherit Class HostCountedList_(Of T)
        Inherits HostList_(Of T)

        Friend Sub New(Optional m_Items As List(Of T) = Nothing, Optional b_Live As Boolean = False)
            MyBase.New(m_Items, b_Live)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m__Items.Count
            End Get
        End Property

    End Class

    ''' <summary>A collection with Count and a 1-based default Item.</summary>
    Public MustInherit Class HostIndexedList_(Of T)
        Inherits HostCountedList_(Of T)

        Friend Sub New(Optional m_Items As List(Of T) = Nothing, Optional b_Live As Boolean = False)
            MyBase.New(m_Items, b_Live)
        End Sub

        ''' <summary>1-based.</summary>
        Default Public ReadOnly Property Item(index As Integer) As T
            Get
                Return m__Items(index - 1)
            End Get
        End Property

    End Class

End Namespace
