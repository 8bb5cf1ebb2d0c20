Imports MM = Mindjet.MindManager.Interop

''' <summary>
''' Implements a list of marker signatures, which describe
''' the marker set signatures
''' </summary>
Friend Class clsSignatureList
#Region "DOM"

    Private m__Topic As MM.Topic
    Private i__Count As Integer = 0
    Private s__TopicSig As String = ""
    Private o__Signatures() As clsSignature

#End Region
#Region "Implementation"

    Friend Sub Destroy()

        '---  Get rid of all signatures
        Dim i_Ptr As Integer
        For i_Ptr = 0 To i__Count - 1
            o__Signatures(i_Ptr) = Nothing
        Next i_Ptr

        '---  Remove the signature array
        o__Signatures = Nothing

        '---  Reset mmeber variables
        i__Count = 0
        s__TopicSig = ""
        m__Topic = Nothing

    End Sub

    ''' <summary>
    ''' A Nothing topic gives an empty list with no topic attached.
    ''' </summary>
    Friend Sub New(ByVal m_Topic As MM.Topic)

        '---  Constructs from the given topic
        Reload(m_Topic)

    End Sub

    ''' <summary>
    ''' Discards any unsaved changes and rereads the "SignatureList" attribute in the "PowerMarkers"
    ''' namespace.
    ''' </summary>
    Friend Sub Reload(ByVal m_Topic As MM.Topic)

        Dim b_IsAutoMarker As Boolean
        Dim i_Ptr As Integer
        Dim a_Markers() As String
        Dim s_Marker As String

        '---  Get rid of data in storage
        Destroy()

        '--- 00001  Sanity
        If m_Topic Is Nothing Then
            '---  Done
        Else

            '---  Set member variables
            m__Topic = m_Topic

            '---  Obtain the signature from the topic
            '     Store the signature string as ,-separated list of marker names
            '     An automarker name as -nnn$$ (where -nnn is the alphabet assibned to 
            '     a given marker group, typically 0001 ... 0010), other user markers, 
            '     in the order in whithc they have been added (earliest marker twice)
            Try
                ' Any failure while reading leaves the signature empty, the same as a missing
                ' attribute.
                If m__Topic.HasAttributesNamespace("PowerMarkers") Then
                    If m__Topic.Attributes("PowerMarkers").HasAttribute("SignatureList") Then
                        s__TopicSig = m__Topic.Attributes("PowerMarkers").GetAttributeValue("SignatureList")
                    End If
                End If
            Catch ex As Exception
                '---  No signature, not even an empty one
                s__TopicSig = ""
            End Try

            If s__TopicSig.Length > 0 Then

                '---  Translate the signature attribute into our list
                a_Markers = s__TopicSig.Split(","c)
                ' Example: "A$$,B" gives 2 entries, A marked as an auto marker and B not. An empty
                ' segment such as in "A,,B" becomes an entry with empty text.
                i__Count = UBound(a_Markers) + 1
                ReDim o__Signatures(i__Count - 1)

                '---  Create backing store for signatures
                For i_Ptr = 0 To i__Count - 1
                    b_IsAutoMarker = False
                    s_Marker = a_Markers(i_Ptr)
                    If s_Marker.EndsWith("$$") Then
                        b_IsAutoMarker = True
                        s_Marker = s_Marker.Substring(0, s_Marker.Length - "$$".Length)
                    End If
                    ' Loaded entries start with Abandon True, so Save drops them unless Add or
                    ' Update renews them first.
                    o__Signatures(i_Ptr) = New clsSignature(s_Marker, b_IsAutoMarker, True)
                Next i_Ptr

            End If

        End If

    End Sub

    '  Implements the count property
    Friend ReadOnly Property Count() As Integer
        Get
            Return Me.i__Count
        End Get
    End Property

    '  Implements the indexed item retrieval
    Friend ReadOnly Property Item(ByVal i_Index As Integer) As clsSignature
        Get
            Dim o_Signature As clsSignature = Nothing    'Default return value

            If i_Index >= 0 And i_Index <= i__Count - 1 Then
                '---  Valid signature index
                o_Signature = o__Signatures(i_Index)
            End If

            Return o_Signature

        End Get
    End Property

    '  Implements the ContainsMarker function query
    Friend Function ContainsMarker(ByVal s_Signature As String, _
                            Optional ByVal b_ObserveAutoMarker As Boolean = False, _
                            Optional ByVal b_IsAutoMarker As Boolean = True _
                          ) As Boolean

        Dim i_Ptr As Integer

        '---  Locate the given item
        i_Ptr = f_ContainsMarker(s_Signature)
        ContainsMarker = False

        If i_Ptr = N_NoIndex Then
            '---  Signature not on the signature list
        Else
            If b_ObserveAutoMarker Then
                ContainsMarker = o__Signatures(i_Ptr).IsAutoMarker = b_IsAutoMarker
            Else
                ContainsMarker = True
            End If
        End If

        '---  Done
        Return ContainsMarker

    End Function

    '  Implements the ContainsSavedMarker function query
    Friend Function ContainsSavedMarker(ByVal s_Signature As String) As Boolean

        Dim i_Ptr As Integer

        '---  Locate the given item
        i_Ptr = f_ContainsMarker(s_Signature)
        ContainsSavedMarker = False

        '---  Only return True if the signature on record is not targetted for abandonment
        If i_Ptr = N_NoIndex Then
            '---  Signature not on the signature list
        Else
            ' Abandoned entries count as absent here, unlike in ContainsMarker.
            ContainsSavedMarker = Not o__Signatures(i_Ptr).Abandon
        End If

        '---  Done
        Return ContainsSavedMarker

    End Function

    '  Implements the marker comparison
    Private Function f_ContainsMarker(ByVal s_Signature As String) As Integer

        '  As a side effect, returns the index to the requested item,
        '  or -9999 if the given item is not present

        Dim i_Ptr As Integer
        ' -9999 means not found; the first entry with equal text wins.
        Dim i_HitPtr As Integer

        '---  Locate the given item
        i_HitPtr = N_NoIndex
        For i_Ptr = 0 To i__Count - 1
            If o__Signatures(i_Ptr).Text = s_Signature Then
                i_HitPtr = i_Ptr
                Exit For
            End If
        Next i_Ptr

        '---  Done
        Return i_HitPtr

    End Function

    '  Implements the Add method
    Friend Sub Add(ByVal s_NewSignature As String, ByVal b_IsAutoMarker As Boolean)

        Dim i_InsertPtr As Integer

        ' An existing entry is only renewed and keeps its IsAutoMarker flag; a new entry is
        ' appended as not abandoned.
        i_InsertPtr = f_ContainsMarker(s_NewSignature)
        If i_InsertPtr = N_NoIndex Then
            '---  New marker
            i_InsertPtr = i__Count
            ReDim Preserve o__Signatures(i_InsertPtr)
            o__Signatures(i_InsertPtr) = New clsSignature(s_NewSignature, b_IsAutoMarker, False)
            i__Count += 1
        Else
            '---  Existing signature, just renew it
            o__Signatures(i_InsertPtr).Abandon = False

        End If

    End Sub

    '  Implements the Update method
    Friend Sub Update(ByVal s_NewSignature As String, ByVal b_IsAutoMarker As Boolean, ByVal s_GroupBase As String)

        ' Every entry whose text starts with s_GroupBase belongs to the group, and an empty
        ' s_GroupBase matches all entries.
        Dim b_Updated As Boolean
        Dim i_Ptr As Integer

        '---  Initialize
        If s_NewSignature.Length = 0 Then
            '---  All signatures for a given marker must be taken out
            b_Updated = True
        Else
            '---  We update an existing marker
            b_Updated = False
        End If

        For i_Ptr = 0 To i__Count - 1
            ' The first group entry takes the new text. Once the flag is set, later group entries
            ' are abandoned. Example: entries "0001a" and "0001b" updated to "0001c" with base
            ' "0001" become "0001c" and abandoned "0001b".
            If o__Signatures(i_Ptr).Text.StartsWith(s_GroupBase) Then
                '---  There can only be one marker per group
                If b_Updated Then
                    '---  Eliminate the detail
                    o__Signatures(i_Ptr).Abandon = True
                Else
                    '---  Update the existing signature
                    o__Signatures(i_Ptr).Text = s_NewSignature
                    o__Signatures(i_Ptr).IsAutoMarker = b_IsAutoMarker
                    o__Signatures(i_Ptr).Abandon = False
                    '---  We have updated a signature
                    b_Updated = True
                End If

            End If

        Next i_Ptr

        '---  Add the updated signature if we didn't already find it earlier
        '     Only add a signature if one hasn't been updated and if it is not
        '     already in there with b_AbandonSelected = True
        If Not b_Updated Then
            '---  We update anyway since we may have found a pre-existing value
            i_Ptr = i__Count
            ReDim Preserve o__Signatures(i_Ptr)
            o__Signatures(i_Ptr) = New clsSignature(s_NewSignature, b_IsAutoMarker, False)
            i__Count += 1
        End If

    End Sub

    '  Implements the Save method
    Friend Sub Save()

        Dim s_TopicSig As String
        Dim i_Ptr As Integer
        Dim b_FlagTopicEvent As Boolean

        '---  Reconstruct the signature list attribute and, if necessary, update
        '     the attribute on the topic
        s_TopicSig = ""
        ' Rebuilds from non-abandoned entries in list order and re-adds "$$" for auto markers.
        ' Example: A (auto), B (abandoned), C gives "A$$,C".
        If i__Count > 0 Then
            For i_Ptr = 0 To i__Count - 1
                '---  The actual coding of the topic signature
                If Not o__Signatures(i_Ptr).Abandon Then
                    If s_TopicSig.Length > 0 Then
                        s_TopicSig += ","
                    End If
                    s_TopicSig += o__Signatures(i_Ptr).Text
                    If o__Signatures(i_Ptr).IsAutoMarker Then
                        s_TopicSig += "$$"
                    End If
                End If
            Next i_Ptr
        End If

        '---  Does the signature list have any impact on the topic attribute?
        If s_TopicSig = s__TopicSig Then
            '---  Nope, new marker siglist agrees with the existing one
        Else
            '---  Yes, make it updated
            ' Suspend and restore are paired through b_FlagTopicEvent, and restore runs even when
            ' the write fails because the Try swallows the error. The stored string follows only a
            ' write that succeeded, so a failed one is tried again by the next Save.
            Events.p_SuspendTopicEvents(b_FlagTopicEvent)
            Try
                ' An empty list deletes the attribute, which Reload treats the same as an empty
                ' value.
                If s_TopicSig.Length > 0 Then
                    '---  Create/update the attribute
                    m__Topic.Attributes("PowerMarkers").SetAttributeValue("SignatureList", s_TopicSig)
                Else
                    '---  Delete the attribute
                    m__Topic.Attributes("PowerMarkers").DeleteAttribute("SignatureList")
                End If
                s__TopicSig = s_TopicSig
            Catch ex As Exception
                '---  whatever
            End Try
            Events.p_RestoreTopicEvents(b_FlagTopicEvent)
        End If

    End Sub

    Friend Function Dump(ByVal s_Prefix As String, ByVal b_Extended As Boolean) As String

        Dim i_Ptr As Integer
        Dim s_Format1 As String
        Dim s_Format2 As String
        Dim s_Lead As String

        s_Format1 = _
         "%1%Marker signatures list for topic %2% (%3% items) %4%"

        s_Format2 = _
                "%n%%1%  Item #%2%  Signature=%3% Abandon=%4%"

        s_Lead = ""
        If b_Extended And i__Count > 0 Then
            For i_Ptr = 0 To i__Count - 1
                s_Lead += Commons.f_Format(s_Format2, s_Prefix, i_Ptr.ToString, o__Signatures(i_Ptr).Text, o__Signatures(i_Ptr).Abandon.ToString)
            Next i_Ptr
        Else
            ' Without extended output, shows the stored attribute string as last read or written.
            s_Lead = Commons.f_Quote(s__TopicSig)
        End If

        '---  Done
        Return Commons.f_Format(s_Format1, s_Prefix, Commons.f_Quote(If(m__Topic Is Nothing, "", Utilities.f_CleanTopicText(m__Topic.Text))), i__Count.ToString, s_Lead)

    End Function
#End Region

End Class


' ---------------------------------------------------------------------------
'   clsSignature
' ---------------------------------------------------------------------------
''' <summary>
''' Encapsulates a marker signature on the signature list
''' </summary>
Friend Class clsSignature
#Region "DOM"

#End Region
#Region "Implementation"
    Private s__Text As String
    Private b__IsAutoMarker As Boolean

#End Region
#Region "DOM"
    Private b__Abandon As Boolean
#End Region
#Region "Implementation"

    ''' <summary>
    ''' b_Abandon is True for entries loaded from the topic and False for entries added in memory.
    ''' </summary>
    Friend Sub New(ByVal s_Text As String, ByVal b_IsAutoMarker As Boolean, ByVal b_Abandon As Boolean)

        '  Constructor
        s__Text = s_Text
        b__IsAutoMarker = b_IsAutoMarker
        b__Abandon = b_Abandon

    End Sub

    '  Implements the Text property
    Friend Property Text() As String
        Get
            Return s__Text
        End Get
        Set(ByVal Value As String)
            s__Text = Value
        End Set
    End Property

    '  Implements the IsAutoMarker flag
    Friend Property IsAutoMarker() As Boolean
        Get
            Return b__IsAutoMarker
        End Get
        Set(ByVal Value As Boolean)
            b__IsAutoMarker = Value
        End Set
    End Property

    '  Implements the Abandon flag
    Friend Property Abandon() As Boolean
        Get
            Return b__Abandon
        End Get
        Set(ByVal Value As Boolean)
            b__Abandon = Value
        End Set
    End Property
#End Region
End Class
