Imports MM = Mindjet.MindManager.Interop

''' <summary>
''' Stack of clsSetData levels. After Flush, index 0 holds a base level, and i__Top points at the
''' current level.
''' </summary>
Friend Class clsSetStack
#Region "DOM"
#End Region
    '  Implements the explosition stack

#Region "Implementation"
    '------------------------------------------------------------------------
    '   Implementation
    '------------------------------------------------------------------------

    Private Const N_AllocSize As Integer = 10

    ''' <summary>
    ''' Allocated in chunks of N_AllocSize; i__Size counts allocated slots, not levels in use.
    ''' </summary>
    Private o__Items() As clsSetData

    Private i__Top As Integer
    Private i__Size As Integer

    Friend Sub New()
        '---  Initialize the stack
        Flush()
    End Sub

    Friend ReadOnly Property IsEmpty() As Boolean
        Get
            ' True when only the base level at index 0 remains (i__Top = 0), or after Destroy
            ' (i__Top = -1).
            Return i__Top <= 0
        End Get
    End Property

    Friend ReadOnly Property Item(Optional ByVal i_RelativeIndex As Integer = 0) As clsSetData
        Get
            ' 0 means the top and negative values count downward. Positive or too-deep values fall
            ' back to the top. With i__Top = 3, Item(-2) is o__Items(1) and Item(-5) is
            ' o__Items(3).
            If i_RelativeIndex <= 0 And i__Top + i_RelativeIndex >= 0 Then
                Item = o__Items(i__Top + i_RelativeIndex)
            Else
                Item = o__Items(i__Top)
            End If
        End Get
    End Property

    Friend Sub Push(Optional ByVal m_Topic As MM.Topic = Nothing, Optional ByVal e_NextStep As clsMapMarkerSet.enumSetMarkerStep = clsMapMarkerSet.enumSetMarkerStep.sms_1_None)

        '  Push onto o__Items a new clsSetData object with the given topic
        '  and the next higher slot with a blank data object.

        '---  Re-dimension the array, if necessary
        If i__Top >= i__Size - 1 Then
            ReDim Preserve o__Items(i__Size + N_AllocSize - 1)
            i__Size += N_AllocSize
        End If

        '---  Move top-of-stack one higher
        i__Top += 1

        '---  Destroy the structure at i__Top, if any
        p_DestroyItem(o__Items(i__Top))

        '---  Create a new data set at i__Top
        o__Items(i__Top) = New clsSetData(m_Topic, e_NextStep)

    End Sub

    Friend Function Pop() As Boolean

        '---  Initialize
        Pop = False

        '---  Execute
        If Not IsEmpty Then
            ' Because of the IsEmpty test, the base level at index 0 is never popped.
            o__Items(i__Top) = Nothing
            i__Top -= 1
            Pop = True

        End If

    End Function

    ''' <summary>
    ''' Destroy resets size to 0 and top to -1, and Push then allocates 10 slots, so the stack ends
    ''' with top = 0 and IsEmpty True.
    ''' </summary>
    Friend Sub Flush()
        '  Flush the entire stack.  An empty structure is left at index = 0.

        Destroy()

        '---  Create new datasets
        Push()
        o__Items(i__Top) = New clsSetData(Nothing, clsMapMarkerSet.enumSetMarkerStep.sms_1_None)

    End Sub

    ''' <summary>
    ''' Setting o_Item to Nothing only clears this ByVal copy. The array slot keeps its reference
    ''' until the caller overwrites it or drops the array.
    ''' </summary>
    Private Sub p_DestroyItem(ByVal o_Item As clsSetData)
        If o_Item Is Nothing Then
            '---  Nothing to destroay
        Else
            o_Item.Destroy()
            o_Item = Nothing
        End If
    End Sub

    Friend Function Dump(ByVal s_Prefix As String, ByVal b_Extended As Boolean) As String
        Dim s_Format1 As String
        Dim s_Format2 As String
        Dim s_Formatted As String
        Dim i_Ptr As Integer

        s_Format1 = _
         "%1%clsSetStack[] Size=%2% TopIndex=%3%%4%"

        s_Format2 = _
                "%n%%1%Index=%2% %3%"

        s_Formatted = ""
        If b_Extended Then
            ' Listed from the top level down to index 0.
            For i_Ptr = i__Top To 0 Step -1
                s_Formatted += Commons.f_Format(s_Format2, s_Prefix, i_Ptr.ToString, o__Items(i_Ptr).Dump(s_Prefix, b_Extended))
            Next i_Ptr
        End If

        '---  Done
        Return Commons.f_Format(s_Format1, s_Prefix, i__Size.ToString, i__Top.ToString, s_Formatted)

    End Function

    Friend Sub Destroy()
        Dim i_Ptr As Integer

        '  Implements garbage collection.

        '---  Destroy the contained entries
        For i_Ptr = 0 To i__Size - 1
            p_DestroyItem(o__Items(i_Ptr))
        Next i_Ptr
        '---  Remove the stack itself
        o__Items = Nothing
        i__Size = 0
        ' Top becomes -1, so the next Push lands at index 0.
        i__Top = i__Size - 1
    End Sub
#End Region
End Class


''' <summary>
''' Defines each individual level of the explosion stack
''' </summary>
Friend Class clsSetData
#Region "DOM"
#End Region
#Region "Implementation"
    '------------------------------------------------------------------------
    '   Implementation
    '------------------------------------------------------------------------

    '  Companion destroy method.
    Friend Sub Destroy()
        ' Resets every field and destroys the SubLists this level holds.
        e__NextStep = clsMapMarkerSet.enumSetMarkerStep.sms_1_None
        m__Topic = Nothing
        i__Counter1 = 0
        i__Counter2 = 0
        If o__SubLists IsNot Nothing Then
            o__SubLists.Destroy()
            o__SubLists = Nothing
        End If
    End Sub

    '  Constructor
    Friend Sub New(ByVal m_Topic As MM.Topic, ByVal e_NextStep As clsMapMarkerSet.enumSetMarkerStep)
        '  This constructor defines the starting state of the engine
        e__NextStep = clsMapMarkerSet.enumSetMarkerStep.sms_1_None
        m__Topic = Nothing
        i__Counter1 = 0
        i__Counter2 = 0
        o__SubLists = Nothing
        m__Topic = m_Topic
        e__NextStep = e_NextStep

    End Sub

    Private e__NextStep As clsMapMarkerSet.enumSetMarkerStep
    '  Holds the step to be executed when popping the stack
    Friend Property NextStep() As clsMapMarkerSet.enumSetMarkerStep
        '  This is the step to be executed when the stack gets popped
        Get
            Return e__NextStep
        End Get
        Set(ByVal Value As clsMapMarkerSet.enumSetMarkerStep)
            e__NextStep = Value
        End Set
    End Property

    Private m__Topic As MM.Topic
    '  Holds the topic for which we are manipulating marker sets
    Friend Property Topic() As MM.Topic
        Get
            Return m__Topic
        End Get
        Set(ByVal Value As MM.Topic)
            m__Topic = Value
        End Set
    End Property

    Private i__Counter1 As Integer
    '  Commanly used counter
    Friend Property Counter1() As Integer
        Get
            Return i__Counter1
        End Get
        Set(ByVal Value As Integer)
            Me.i__Counter1 = Value
        End Set
    End Property
    Private i__Counter2 As Integer
    '  Another commonly used counter
    Friend Property Counter2() As Integer
        Get
            Return i__Counter2
        End Get
        Set(ByVal Value As Integer)
            Me.i__Counter2 = Value
        End Set
    End Property
    Private o__SubLists As clsIntLists
    '  A List of lists used
    Friend Property SubLists() As clsIntLists
        Get
            Return Me.o__SubLists
        End Get
        Set(ByVal Value As clsIntLists)
            Me.o__SubLists = Value
        End Set
    End Property

    Friend Function Dump(ByVal s_Prefix As String, ByVal b_Extended As Boolean) As String

        Dim s_Format As String
        Dim s_Attr1 As String
        Dim s_Attr2 As String
        Dim s_Attr3 As String

        '---  Initialize
        s_Format = _
         ".Topic=%1% .Counter1=%2% .Counter2=%3% .SubLists=%4% %5%"

        s_Attr1 = ""
        s_Attr2 = ""
        s_Attr3 = ""

        '---  Assemble attributes
        If m__Topic Is Nothing Then
            s_Attr1 = "Nothing"
        Else
            s_Attr1 = Commons.f_Quote(m__Topic.Text)
        End If

        ' Only reports whether SubLists is set, not what it contains.
        s_Attr2 = CStr(IIf(o__SubLists Is Nothing, "Nothing", "Object"))

        '---  Done
        Return s_Prefix & _
            Commons.f_Format(s_Format, s_Attr1, i__Counter1.ToString, i__Counter2.ToString, s_Attr2, s_Attr3)

    End Function
#End Region
End Class
