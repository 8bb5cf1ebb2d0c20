Option Explicit On
Option Strict On

''' <summary>
''' The TaskPane package: creates a host task pane around a window of the add-in, and hands it back
''' on destroy. The caller keeps the pane and its saved state (existed before, earlier window) and
''' passes them to every call.
''' </summary>
''' <remarks>
''' The host has a type of the same name. Inside this module the name TaskPane means the module,
''' so the host type is always written in full.
''' </remarks>
Friend Module TaskPane

  ''' <summary>
  ''' Looks for a host pane with caption s_Caption. If there is one, it is reused: b_Existed is set
  ''' and its window handle is saved in i_SavedHWnd before it is given i_HWnd. Otherwise a new pane
  ''' is added. Returns True when m_TaskPane holds a pane afterwards.
  ''' </summary>
  Friend Function f_CreateTaskPane(ByRef m_TaskPane As Mindjet.MindManager.Interop.TaskPane, _
                                   ByRef b_Existed As Boolean, _
                                   ByRef i_SavedHWnd As Integer, _
                                   ByVal i_HWnd As Integer, _
                                   ByVal s_IconPath As String, _
                                   ByVal s_Caption As String, _
                                   ByVal s_TabCaption As String) As Boolean

    Dim i_Pane As Integer

    b_Existed = False
    i_SavedHWnd = 0
    m_TaskPane = Nothing

    Try

      'Is there a pane with this caption already? (the collection is 1-based)
      For i_Pane = 1 To m_MindManager.TaskPanes.Count
        If m_MindManager.TaskPanes(i_Pane).Caption = s_Caption Then
          m_TaskPane = m_MindManager.TaskPanes(i_Pane)
          Exit For
        End If
      Next

      If m_TaskPane IsNot Nothing Then
        'Take it over, remembering what it showed
        b_Existed = True
        i_SavedHWnd = m_TaskPane.hWnd
        m_TaskPane.hWnd = i_HWnd
      Else
        'Create a new one
        m_TaskPane = m_MindManager.TaskPanes.Add(i_HWnd, s_IconPath, s_Caption, s_TabCaption)
      End If

    Catch ex As Exception

      p_HandleError("While creating TaskPane", "Caption = " & s_Caption, ex)
      m_TaskPane = Nothing

    End Try

    f_CreateTaskPane = (m_TaskPane IsNot Nothing)

  End Function 'f_CreateTaskPane

  ''' <summary>
  ''' A pane that existed before gets its saved window back and stays; a pane made by
  ''' f_CreateTaskPane is deleted. Afterwards the pane and its saved state are cleared. Returns
  ''' False only when the host call fails.
  ''' </summary>
  Friend Function f_DestroyTaskPane(ByRef m_TaskPane As Mindjet.MindManager.Interop.TaskPane, _
                                    ByRef b_Existed As Boolean, _
                                    ByRef i_SavedHWnd As Integer) As Boolean

    f_DestroyTaskPane = True

    Try

      If m_TaskPane IsNot Nothing Then
        If b_Existed Then
          m_TaskPane.hWnd = i_SavedHWnd
        Else
          m_TaskPane.Delete()
        End If
      End If

    Catch ex As Exception

      p_HandleError("While destroying TaskPane", "", ex)
      f_DestroyTaskPane = False

    End Try

    m_TaskPane = Nothing
    b_Existed = False
    i_SavedHWnd = 0

  End Function 'f_DestroyTaskPane

  ''' <summary>
  ''' Shows another window in the pane. Returns False when there is no pane or the host call fails.
  ''' </summary>
  Friend Function f_SetTaskPaneHWnd(ByRef m_TaskPane As Mindjet.MindManager.Interop.TaskPane, _
                                    ByVal i_HWnd As Integer) As Boolean

    f_SetTaskPaneHWnd = False

    If m_TaskPane IsNot Nothing Then
      Try
        m_TaskPane.hWnd = i_HWnd
        f_SetTaskPaneHWnd = True
      Catch ex As Exception
        p_HandleError("While setting TaskPane hWnd", "", ex)
      End Try
    End If

  End Function 'f_SetTaskPaneHWnd

  ''' <summary>
  ''' The window shown in the pane, or 0 when there is no pane.
  ''' </summary>
  Friend Function f_GetTaskPaneHwnd(ByRef m_TaskPane As Mindjet.MindManager.Interop.TaskPane) As Integer

    f_GetTaskPaneHwnd = 0

    If m_TaskPane IsNot Nothing Then
      Try
        f_GetTaskPaneHwnd = m_TaskPane.hWnd
      Catch ex As Exception
        p_HandleError("While reading TaskPane hWnd", "", ex)
      End Try
    End If

  End Function 'f_GetTaskPaneHwnd

End Module
