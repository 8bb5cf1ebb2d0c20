#Region "Option declarations"

Option Strict On
Option Explicit On

#End Region

''' <summary>
''' About dialog, opened by the About command and by every command that finds no usable licence
''' (Ribbon.ShowAboutDialogue). It is frmSplash (version, licence status, key entry, Help, Purchase,
''' Support, Continue) with the licence status read for MarkerCount, plus what clsOptions offers an
''' About box: the update status and links to the read-me-first document and the vendor home page.
''' Each of these rows shows only when its message is set; the rows sit between the licence box and
''' the show-at-startup box.
''' </summary>
Public Class frmAbout

#Region "Properties"

  Private i__MarkerCount As Integer = -1

  ''' <summary>
  ''' The marker count the licence status is read for; -1 (the default) keeps the count the licence
  ''' last stored. Set before ShowDialog.
  ''' </summary>
  Friend Property MarkerCount() As Integer
    Get
      Return i__MarkerCount
    End Get
    Set(ByVal value As Integer)
      i__MarkerCount = value
    End Set
  End Property

#End Region

#Region "Form events"

  ''' <summary>
  ''' The About texts are set before frmSplash's Load handler runs, because that handler lays out the
  ''' form through p_Resize, which places only the rows that have text.
  ''' </summary>
  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    p_LoadAbout()
    MyBase.OnLoad(e)
    ' frmSplash's Load handler has set the splash caption; the About caption replaces it.
    Me.Text = Utilities.f_GetMessage(340)
  End Sub

  Private Sub p_LoadAbout()
    With Utilities.o_Options
      ' UpdatesAvailable asks the web again on every read that gave -1, so it is read once here.
      ' Without an update address (message 429) it returns -1 at once and the row stays empty, as
      ' "offline" would be wrong then.
      Me.lblUpdates.Text = ""
      If .CanCheckForUpdates Then
        Select Case .UpdatesAvailable
          Case 0
            Me.lblUpdates.Text = Utilities.f_GetMessage(341)
          Case 1
            Me.lblUpdates.Text = Utilities.f_GetMessage(342)
          Case Else
            Me.lblUpdates.Text = Utilities.f_GetMessage(343)
        End Select
      End If

      Me.lnkReadMeFirst.Text = ""
      If .CanReadMeFirst Then Me.lnkReadMeFirst.Text = Utilities.f_GetMessage(344)

      Me.lnkVendorHome.Text = ""
      If .VendorHomeURL.Length > 0 Then Me.lnkVendorHome.Text = Utilities.f_GetMessage(345)
    End With
  End Sub

  ''' <summary>
  ''' Lays out frmSplash's window, then inserts the About rows below the licence box and moves the
  ''' show-at-startup box and the buttons down by their height.
  ''' </summary>
  Protected Overrides Sub p_Resize()
    Dim m_Top As Integer
    Dim m_Shift As Integer = 0
    Dim o_Control As Control
    Dim e_Status As clsLicense.enumLicenseKeyStatus

    ' A count of 0 or more is stored by LicenseStatus, and the status texts and colours that
    ' frmSplash reads without a count use the stored one. Entering a key resets the stored count,
    ' so it is given again before every layout.
    e_Status = Utilities.o_Options.License.LicenseStatus(i__MarkerCount)

    MyBase.p_Resize()

    m_Top = Me.grpLicense.Top + Me.grpLicense.Height + 10
    For Each o_Control In New Control() {Me.lblUpdates, Me.lnkReadMeFirst, Me.lnkVendorHome}
      o_Control.Visible = (o_Control.Text.Length > 0)
      If o_Control.Text.Length > 0 Then
        o_Control.Left = 20
        o_Control.Top = m_Top + m_Shift
        m_Shift += o_Control.PreferredSize.Height + 10
      End If
    Next

    If m_Shift > 0 Then
      For Each o_Control In New Control() {Me.chkShowSplash, Me.btnHelp, Me.btnPurchase, Me.btnSupport, Me.btnContinue}
        o_Control.Top += m_Shift
      Next
      Me.ClientSize = New System.Drawing.Size(Me.ClientSize.Width, Me.ClientSize.Height + m_Shift)
    End If
  End Sub

  Private Sub lnkReadMeFirst_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkReadMeFirst.LinkClicked
    With Utilities.o_Options
      ' A local read-me file wins over the address, as in Ribbon.p_OpenDocument. ReadMeFirstFile
      ' is the name as configured, found by f_LocateFile, which also gives its full path.
      If .ReadMeFirstFile.Length > 0 Then
        Commons.p_ShellExecute("", Utilities.f_LocateFile(.ReadMeFirstFile))
      Else
        Ribbon.p_OpenDocument("", .ReadMeFirstURL)
      End If
    End With
  End Sub

  Private Sub lnkVendorHome_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkVendorHome.LinkClicked
    Ribbon.p_OpenDocument("", Utilities.o_Options.VendorHomeURL)
  End Sub

#End Region

End Class
