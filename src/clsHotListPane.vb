Option Strict On
Option Explicit On

''' <summary>
''' Owns the hotlist form and the task pane hosting it. The pane is created and destroyed through
''' the TaskPane package.
''' </summary>
Friend Class clsHotListPane

#Region "Class member variables"


  'Remember if this task pane is activated
  Private b__Activated As Boolean = False

  'Remember if this task pane is visible
  Private b__Visible As Boolean = False

  'Form that implements the user interface on the hotlist pane
  Private o__frmHotList As frmHotList = Nothing

  'My task pane (don't know why without this variable we lose the treeview) 
  Private m__HotListPane As Mindjet.MindManager.Interop.TaskPane = Nothing

  'Task pane state kept for the TaskPane package
  Private b__HotListPaneExisted As Boolean = False
  ''' <summary>
  ''' Kept between calls because TaskPane's create and destroy functions both receive this pane
  ''' state.
  ''' </summary>
  Private i__HotListPaneSavedHWnd As Integer = 0

#End Region 'Class member variables

#Region "Creation and destruction"


  Friend Sub Destroy()

    ' Activated = False runs first, so the pane is destroyed before the form it hosts is disposed.
    p_DestroyHotList()

  End Sub 'Destroy


  Private Sub p_DestroyHotList()

    'Close and kill all objects involved in the HotList
    'Close the HotList pane
    Activated = False

    'Kill the HotList form
    If Not o__frmHotList Is Nothing Then
      o__frmHotList.Destroy()
      o__frmHotList.Dispose()
      o__frmHotList = Nothing
    End If

  End Sub 'p_DestroyHotList

  '
  ' Constructor
  '

  Friend Sub New()

    'Chain to my parent class to handle Locale variances
    MyBase.New()

    ' If this fails, the form stays Nothing, Activated can never become True, and Dump must not be
    ' called.
    Try

      'Instantiate the HotList form here
      If o__frmHotList Is Nothing Then
        o__frmHotList = New frmHotList()
        ' Called before the form's Handle is used to create the pane.
        o__frmHotList.Initialise()
      End If

    Catch ex As Exception

      'In case of a problem, don't refuse to load the file without a hotlist
      p_HandleError("While creating HotList Task Pane", _
                    "", _
                    ex)

    End Try

  End Sub 'New
#End Region 'Creation and destruction

#Region "Access to class"


  Friend Property Activated() As Boolean

    Get

      Return b__Activated

    End Get

    Set(ByVal b_Value As Boolean)


      Dim b_HotListPaneActivated As Boolean = False


      'Avoid reentrance
      If b__Activated <> b_Value Then


        If b_Value Then


          'Create the HotList pane with a handle to the HotList form
          If Not o__frmHotList Is Nothing Then

            ' Activation counts as successful unless the creation call throws.
            b_HotListPaneActivated = True

            Try

              'Create the hotlist pane
              Call f_CreateHotListPane(CInt(o__frmHotList.Handle), _
                                        Ribbon.f_GetImagePath(f_GetMessage(281)), _
                                        f_GetMessage(282), _
                                        f_GetMessage(280))

            Catch ex As Exception

              'Something went wrong
              b_HotListPaneActivated = False
              p_HandleError("While accessing o_HotListPage.Handle", _
                            "", _
                            ex)

            End Try

          End If 'If Not o__frmHotList Is Nothing Then

        Else

          'Destroy the hotlist pane by asking the TaskPane package
          b_HotListPaneActivated = False
          ' Deactivation always records False, whatever happens here.
          Call TaskPane.f_DestroyTaskPane(m__HotListPane, _
                                          b__HotListPaneExisted, _
                                          i__HotListPaneSavedHWnd)

        End If 'If b_Value Then else

        ' Assigned only on an actual change, so repeated sets do nothing.
        b__Activated = b_HotListPaneActivated

      End If 'Avoid reentrance

    End Set


  End Property 'Activated

  Friend Property Visible() As Boolean

    Get

      If Me.b__Activated Then
        ' The pane is only read while activated.
        Return Me.m__HotListPane.Visible
      Else
        Return False
      End If

    End Get

    Set(ByVal b_Value As Boolean)

      'Set visibility only if requested and available
      If b_Value AndAlso Me.b__Activated AndAlso Not Me.m__HotListPane.Visible Then
        ' Only showing is supported. Setting False does nothing.
        Me.m__HotListPane.Activate()
      End If

    End Set

  End Property 'Visible

  Friend ReadOnly Property NewlyVisible() As Boolean

    Get

      Dim b_Result As Boolean = Me.Visible

      ' True only on the first read after the pane turns visible. Reading it updates the cached
      ' flag that gates UpdateHotList and UpdateControls, so those do nothing until a caller has
      ' read this property.
      NewlyVisible = b_Result And Not b__Visible

      b__Visible = b_Result

    End Get

  End Property 'NewlyVisible

  '
  ' Used to update the HotList
  '


  Friend Sub UpdateHotList()

    ' Uses the cached visibility from NewlyVisible, not the pane's live state.
    If Me.b__Activated AndAlso Me.b__Visible Then Me.o__frmHotList.UpdateHotList()

  End Sub 'UpdateHotList

  '
  ' Used to update the controls on the HotList
  '


  Friend Sub UpdateControls(Optional ByVal b_ConfigOnly As Boolean = False)

    If Me.b__Activated AndAlso Me.b__Visible Then Me.o__frmHotList.UpdateControls(b_ConfigOnly)

  End Sub 'UpdateControls


  Private Function f_CreateHotListPane(ByVal i_HWnd As Integer, _
                                       ByVal s_IconPath As String, _
                                       ByVal s_Caption As String, _
                                       ByVal s_TabCaption As String) _
                                      As Boolean

    'Just delegate to the TaskPane package
    f_CreateHotListPane = TaskPane.f_CreateTaskPane(Me.m__HotListPane, _
                                                    Me.b__HotListPaneExisted, _
                                                    Me.i__HotListPaneSavedHWnd, _
                                                    i_HWnd, _
                                                    s_IconPath, _
                                                    s_Caption, _
                                                    s_TabCaption)

  End Function 'f_CreateHotListPane()

  Private Function f_SetHotListPaneHWnd(ByVal i_HWnd As Integer) As Boolean

    ' Changing the hosted window moves focus, which can change the active document.
    f_SetHotListPaneHWnd = TaskPane.f_SetTaskPaneHWnd(Me.m__HotListPane, i_HWnd)

    'Make sure the currently selected item did not become another thing
    'just because of the focus change
    Call p_ReselectActiveDocument()

  End Function 'f_SetHotListPaneHWnd()

  Private Function f_GetHotListPaneHWnd() As Integer

    f_GetHotListPaneHWnd = TaskPane.f_GetTaskPaneHwnd(Me.m__HotListPane)

  End Function 'f_GetHotListPaneHwnd()

#End Region 'Access to class

#Region "Diagnostics"

  ''' <summary>
  ''' Requires the form, which is Nothing if the constructor failed or after Destroy.
  ''' </summary>
  Friend Function Dump(ByVal s_Prefix As String, _
                       ByVal b_Extended As Boolean) _
                      As String

    'Return the dump of the HotList form
    Return (Me.o__frmHotList.Dump(s_Prefix, b_Extended))

  End Function 'Dump
#End Region 'Diagnostics

End Class 'clsHotListPane
