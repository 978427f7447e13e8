Namespace QUAVAREL.VV.DB
''' <summary>
''' Held in Globals.clsapplication; this program uses none of its members.
''' </summary>
Public Class clsApplication
End Class
End Namespace
