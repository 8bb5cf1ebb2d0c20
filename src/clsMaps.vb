''' <summary>
''' Keeps one clsMap wrapper per MindManager document in a growable array whose freed slots are
''' reused, and tracks which wrapper is the active one. Documents and maps are matched by object
''' reference. Map returns the wrapper for a document, creating one in the first free slot or in a
''' newly appended slot when the document is unknown. Most other members forward to the active map
''' and return False, or do nothing, when there is none. Changing the active map refreshes
''' o_HotListPane, Load fills the collection from the open documents, and Destroy releases every
''' wrapper.
''' </summary>
Friend Class clsMaps

    ''' <summary>
    ''' Slots may hold Nothing after RemoveDocument. The array only grows, one slot at a time in
    ''' f_FirstFree, until Destroy clears it.
    ''' </summary>
    Private o__Maps() As clsMap
    ''' <summary>
    ''' Number of non-Nothing slots, so it can be smaller than i__Size after removals.
    ''' </summary>
    Private i__Count As Integer = 0
    ''' <summary>
    ''' Length of o__Maps and the bound of every scan; it stays 0 while the array is Nothing, so
    ''' loops skip it.
    ''' </summary>
    Private i__Size As Integer = 0
    ''' <summary>
    ''' Nothing means no active document; set it through ActiveMap so the pane is refreshed.
    ''' </summary>
    Private o__ActiveMap As clsMap = Nothing


    Friend Sub Destroy()

        Dim I As Integer

        ' Each wrapper is destroyed before its slot is cleared, and the counters are reset so a
        ' later Map call starts from an empty array.
        For I = 0 To i__Size - 1
            If (Not o__Maps(I) Is Nothing) Then
                o__Maps(I).Destroy()
                o__Maps(I) = Nothing
            End If
        Next

        o__Maps = Nothing
        ' This is assigned directly rather than through ActiveMap, so the hot list pane is not
        ' updated here.
        o__ActiveMap = Nothing

        i__Size = 0
        i__Count = 0

    End Sub
    Friend Sub New()

        MyBase.New()

        i__Count = 0
        i__Size = 0
        o__ActiveMap = Nothing
        o__Maps = Nothing

    End Sub
    Friend ReadOnly Property HasActiveMap() As Boolean
        Get
            Return (Not o__ActiveMap Is Nothing)
        End Get
    End Property
    Friend ReadOnly Property HasValidMap() As Boolean
        Get

            If HasActiveMap Then
                Return ActiveMap.IsValidMap
            Else
                Return False
            End If

        End Get
    End Property
    Friend Property ActiveMap() As clsMap
        Get
            Return o__ActiveMap
        End Get
        Set(ByVal value As clsMap)

            ' Reassigning the same reference does nothing, so repeated activations of one document
            ' do not re-run the pane updates.
            If Not value Is o__ActiveMap Then
                o__ActiveMap = value
                o_HotListPane.UpdateControls(False)
                o_HotListPane.UpdateHotList()
            End If

        End Set
    End Property
    Friend Sub ActivateDocument(ByVal m_Document As Mindjet.MindManager.Interop.Document)
        ' A document seen for the first time gets its wrapper here, via Map, before it becomes
        ' active.
        ActiveMap = Map(m_Document)
    End Sub
    Friend Sub DeactivateDocument()
        ActiveMap = Nothing
    End Sub
    Friend Sub RemoveDocument(ByVal m_Document As Mindjet.MindManager.Interop.Document)

        Dim I As Integer

        ' The active map is dropped through the setter before its wrapper is destroyed, so it
        ' never refers to a destroyed wrapper.
        If (o__ActiveMap IsNot Nothing) AndAlso (m_Document Is o__ActiveMap.Document) Then
            ActiveMap = Nothing
        End If

        I = f_IndexOfDocument(m_Document)

        If (I <> N_NoIndex) Then

            ' The slot is emptied rather than removed, so other maps keep their indexes and
            ' f_FirstFree can reuse this one.
            If Not o__Maps(I) Is Nothing Then
                o__Maps(I).Destroy()
                o__Maps(I) = Nothing
                i__Count = (i__Count - 1)

                ' When the last map is removed, the active map is cleared again; the setter
                ' ignores this if it is already Nothing.
                If (i__Count = 0) Then
                    ActiveMap = Nothing
                End If
            End If

        End If

    End Sub
    Friend ReadOnly Property Count() As Integer
        Get
            Return i__Count
        End Get
    End Property
    Friend ReadOnly Property ActiveMode() As Boolean
        Get

            Dim b_Result As Boolean = False

            If HasActiveMap Then
                b_Result = o__ActiveMap.ActiveMode
            End If

            Return b_Result

        End Get
    End Property
    Friend Function ChangeActiveMode(ByVal b_ActiveMode As Boolean) As Boolean

        ChangeActiveMode = False

        If HasActiveMap Then
            ChangeActiveMode = ActiveMap.ChangeActiveMode(b_ActiveMode)
        End If

    End Function
    Friend ReadOnly Property AutoMode() As Boolean
        Get

            Dim b_Result As Boolean = False

            If HasActiveMap Then
                b_Result = o__ActiveMap.AutoMode
            End If

            Return b_Result

        End Get
    End Property
    Friend Function ChangeAutoMode(ByVal b_AutoMode As Boolean) As Boolean

        ' When no map is active, the result is never assigned, so the function returns the Boolean
        ' default False.
        If HasActiveMap Then
            ChangeAutoMode = ActiveMap.ChangeAutoMode(b_AutoMode)
        End If

    End Function
    Friend Property TreeViewEditing() As Boolean
        Get
            ' The getter defaults to False and the setter discards the value when no map is
            ' active; the following three properties use the same pattern.
            TreeViewEditing = False

            If HasActiveMap Then
                TreeViewEditing = o__ActiveMap.TreeViewEditing
            End If
        End Get

        Set(ByVal Value As Boolean)

            If HasActiveMap Then
                ActiveMap.TreeViewEditing = Value
            End If

        End Set
    End Property
    Friend Property HideCompletedTasks() As Boolean
        Get
            HideCompletedTasks = False

            If HasActiveMap Then
                HideCompletedTasks = o__ActiveMap.HideCompletedTasks
            End If
        End Get

        Set(ByVal Value As Boolean)

            If HasActiveMap Then
                ActiveMap.HideCompletedTasks = Value
            End If

        End Set
    End Property
    Friend Property HasConfiguration() As Boolean
        Get
            HasConfiguration = False

            If HasActiveMap Then
                HasConfiguration = o__ActiveMap.HasConfiguration
            End If
        End Get

        Set(ByVal Value As Boolean)

            If HasActiveMap Then
                o__ActiveMap.HasConfiguration = Value
            End If

        End Set
    End Property
    Friend Property ConfigIsStale() As Boolean
        Get
            ConfigIsStale = False

            If HasActiveMap Then
                ConfigIsStale = o__ActiveMap.ConfigIsStale
            End If
        End Get

        Set(ByVal Value As Boolean)

            If HasActiveMap Then
                o__ActiveMap.ConfigIsStale = Value
            End If

        End Set
    End Property
    Friend Function Update(ByVal b_ReloadMarkerSets As Boolean) As Boolean

        Update = False

        If HasActiveMap Then
            Update = o__ActiveMap.Update(b_ReloadMarkerSets)
        End If

    End Function
    Friend Function Configure(ByVal e_ConfigMethod As enumMapConfigurationMethod, _
                              Optional ByVal m_Topic As Mindjet.MindManager.Interop.Topic = Nothing) As Boolean

        Configure = False

        If HasActiveMap Then
            Configure = o__ActiveMap.Configure(e_ConfigMethod, m_Topic)
        End If

    End Function
    Friend Sub UpdateGroupLegends()

        If HasActiveMap Then
            o__ActiveMap.UpdateGroupLegends()
        End If

    End Sub
    ''' <summary>
    ''' Example: slots [A, Nothing, C] with size 3 and count 2. An unknown document D lands in index
    ''' 1 and count becomes 3. If no slot were free, index 3 would be appended and size would become
    ''' 4.
    ''' </summary>
    Friend Function Map(ByVal m_Document As Mindjet.MindManager.Interop.Document) As clsMap

        Dim I As Integer = f_IndexOfDocument(m_Document)

        If (I = N_NoIndex) Then
            I = f_FirstFree(m_Document)
        End If

        Return o__Maps(I)

    End Function
    Private Function f_FirstFree(ByVal m_Document As Mindjet.MindManager.Interop.Document) As Integer

        Dim I As Integer
        Dim J As Integer = (-1)  ' index of first free element; -1 if not found

        ' The first Nothing slot wins, so lower indexes are refilled first.
        For I = 0 To (i__Size - 1)
            If (o__Maps(I) Is Nothing) Then
                J = I
                Exit For
            End If
        Next

        If (J < 0) Then
            J = i__Size
            ' ReDim Preserve takes the upper bound J, so the length becomes old size + 1 and
            ' existing wrappers are kept.
            ReDim Preserve o__Maps(J)
            i__Size = (i__Size + 1)
        End If

        o__Maps(J) = New clsMap(m_Document)
        i__Count = (i__Count + 1)

        Return J

    End Function
    Friend Function ContainsMap(ByVal o_Map As clsMap) As Boolean
        Return (f_IndexOfMap(o_Map) <> N_NoIndex)
    End Function
    Friend Function ContainsDocument(ByVal m_Document As Mindjet.MindManager.Interop.Document) As Boolean
        Return (f_IndexOfDocument(m_Document) <> N_NoIndex)
    End Function
    ''' <summary>
    ''' Returns the first slot whose wrapper holds the same Document object; a Nothing document
    ''' gives N_NoIndex without scanning.
    ''' </summary>
    Private Function f_IndexOfDocument(ByVal m_Document As Mindjet.MindManager.Interop.Document) As Integer

        Dim I As Integer

        f_IndexOfDocument = N_NoIndex

        If (m_Document Is Nothing) Then
        Else

            For I = 0 To (i__Size - 1)
                If Not o__Maps(I) Is Nothing Then
                    If o__Maps(I).Document Is m_Document Then
                        f_IndexOfDocument = I
                        Exit For
                    End If
                End If
            Next

        End If

    End Function
    Private Function f_IndexOfMap(ByVal o_Map As clsMap) As Integer

        Dim I As Integer

        f_IndexOfMap = N_NoIndex

        If (o_Map Is Nothing) Then
        Else

            ' Empty slots are skipped, and the match is by reference identity, not by value
            ' equality.
            For I = 0 To (i__Size - 1)
                If o__Maps(I) Is Nothing Then
                Else
                    If o__Maps(I) Is o_Map Then
                        f_IndexOfMap = I
                        Exit For
                    End If
                End If
            Next

        End If

    End Function
    Friend Sub Load()

        Dim m_Document As Mindjet.MindManager.Interop.Document

        ' The active document goes through ActivateDocument, so it gets a wrapper and also becomes
        ' active; every other document only gets a wrapper.
        For Each m_Document In m_MindManager.Documents(False)
            If m_Document Is m_MindManager.ActiveDocument Then
                ActivateDocument(m_Document)
            Else
                Map(m_Document)
            End If
        Next

        m_Document = Nothing
    End Sub
    Friend Function Dump(ByVal s_Prefix As String, ByVal b_Extended As Boolean) As String

        Const s_Template As String = "%1% clsMaps[] contains %2% maps%3%"
        Const s_Template_Map As String = "%n%%1%"
        Dim s_Map As String = ""

        ' Per-map detail is built only when extended output is requested and at least one map
        ' exists; otherwise the third placeholder is empty.
        If (b_Extended And (i__Count > 0)) Then

            Dim I As Integer

            For I = 0 To (i__Size - 1)
                If Not o__Maps(I) Is Nothing Then
                    ' Each occupied slot contributes its own Dump, given the same prefix and
                    ' extended flag.
                    s_Map &= f_Format(s_Template_Map, o__Maps(I).Dump(s_Prefix, b_Extended))
                End If
            Next

        Else
            s_Map = ""
        End If

        ' The reported count is i__Count, the number of live maps, not the array length.
        Return f_Format(s_Template, s_Prefix, i__Count.ToString, s_Map)

    End Function
End Class
