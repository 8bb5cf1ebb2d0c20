Imports Mindjet.MindManager.Interop

''' <summary>J1, J2: the host loads and unloads the add-in.</summary>
Public Class LoadTests

    ''' <summary>
    ''' Connecting adds the ribbon group, one task pane and one options page, and disconnecting
    ''' removes all three.
    ''' </summary>
    <Fact>
    Public Sub LoadAddsGroupPaneAndOptionsPage_UnloadRemovesThem()
        Using o_Host As New HostSession()
            Dim o_Group As RibbonGroup = o_Host.AddInGroup()
            Assert.NotNull(o_Group)
            ' The group's buttons are checked in their exact order.
            Assert.Equal({"Active", "Configure", "About", "Auto", "Update", "Help"}, o_Group.GroupControls.Cast(Of Control).Select(Function(c) c.Command.Caption).ToArray())
            Assert.Equal(1, o_Host.App.TaskPanes.Count)
            Assert.Equal("PowerMarkers hot list", o_Host.App.TaskPanes(1).Caption)
            Assert.Equal(1, o_Host.App.OptionPanes.Count)

            o_Host.Disconnect()
            Assert.Null(o_Host.AddInGroup())
            Assert.Equal(0, o_Host.App.TaskPanes.Count)
            Assert.Equal(0, o_Host.App.OptionPanes.Count)
            ' Reconnecting lets Dispose disconnect a connected add-in.
            o_Host.Connect()
        End Using
    End Sub

    ''' <summary>Messages.ini text: each %nn code becomes its character, also two codes at the end.</summary>
    <Fact>
    Public Sub MessageLine_WithTwoCharacterCodesAtItsEnd_GetsBothReplaced()
        ' Both codes end the string, and both must be replaced, giving "Pane AB".
        Assert.Equal("Pane AB", PowerMarkersMM9.Utilities.f_MessagePlaceholders("Pane %41%42", True, False))
    End Sub

End Class
