Namespace Mindjet.MindManager.Interop
Partial Public Class Application
End Class
End Namespace
