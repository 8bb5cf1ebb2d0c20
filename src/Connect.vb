' Receives the host's add-in lifecycle callbacks through IDTExtensibility2 and passes each one,
' with its arguments unchanged, to the procedure for the same event in ConnectFunctions, so this
' class keeps no state or logic of its own.
Imports Extensibility

Imports System.Runtime.InteropServices

''' <summary>
''' COM registration records this fixed GUID and ProgId, so changing either means registering the
''' add-in again.
''' </summary>
<GuidAttribute("B0AD600E-AE4F-4557-837D-6137625865D1"), _
ProgIdAttribute("PowerMarkersMM9.Connect")> Public Class Connect
   Implements Extensibility.IDTExtensibility2

   ' This class is a couple of wrappers to transfer control from MM9 application to ConnectFunctions

   Sub OnConnection(ByVal application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
      ConnectFunctions.p_OnConnection(application, connectMode, addInInst, custom)
   End Sub

   Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
      ConnectFunctions.p_OnAddInsUpdate(custom)
   End Sub

   Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
      ConnectFunctions.p_OnStartupComplete(custom)
   End Sub

   Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
      ' RemoveMode tells whether the host is shutting down or the user unloaded the add-in.
      ConnectFunctions.p_OnDisconnection(RemoveMode, custom)
   End Sub

   Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
      ConnectFunctions.p_OnBeginShutdown(custom)
   End Sub

End Class
