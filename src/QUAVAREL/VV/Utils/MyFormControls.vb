Namespace QUAVAREL.VV.Utils
''' <summary>
''' Describes one control for security purposes: its form, object type, object, item, level and a
''' display description.
''' </summary>
Public Class MyFormControls
    Public MyControl As Object
    Public MyFormname As String
    Public MySecurityObjecttype As String
    Public MySecurityObject As String
    Public MySecurityObjectItem As String
    Public MyDescription As String
    Public MyLevel As Integer

    Public Sub New(ByVal ctl As Object, ByVal Formname As String, ByVal securityobjecttype As String, ByVal Securityobject As String, ByVal SecurityObjectItem As String, Optional ByVal level As Integer = 0, Optional ByVal desc As String = "")
        MyControl = ctl
        MySecurityObjecttype = securityobjecttype
        MyFormname = Formname
        MySecurityObject = Securityobject
        MySecurityObjectItem = SecurityObjectItem
        If desc = "" Then
            ' With no description given, Get_Description takes it from the control's Text or Name.
            MyDescription = Get_Description(ctl)
        Else
            MyDescription = desc
        End If
        ' Access-key ampersands are stripped, so "&Save" becomes "Save"; if the description is
        ' Nothing, Replace throws, the error is ignored and the description stays Nothing.
        Try
            MyDescription = MyDescription.Replace("&", "")
        Catch ex As Exception

        End Try

        MyLevel = level


    End Sub

    ''' <summary>
    ''' Type names are compared in lowercase, so "ToolStripMenuItem" matches "toolstripmenuitem" and
    ''' returns Text; every other type, such as a TextBox, returns Name. The control is late-bound,
    ''' so Text and Name are resolved at run time.
    ''' </summary>
    Private Function Get_Description(ByRef ctl As Object) As String
        Dim t As Type
        t = ctl.GetType
        Select Case LCase(t.Name)
            Case "menustrip", "toolstripmenuitem", "toolstrip", "toolstripbutton", "contextmenustrip", "tabpage", "c1truedbgrid", "label"
                Return ctl.Text
            Case Else

        End Select
        Return ctl.Name
    End Function
    Private Function Objexists() As Boolean
        Dim lcmd As New SqlClient.SqlCommand
        lcmd.CommandText = "dbo.[my_security_check_entry]"
        lcmd.CommandType = CommandType.StoredProcedure
        lcmd.Connection = conn.scoDBConnection

        Try
            lcmd.Parameters.Add(New SqlClient.SqlParameter("@form", SqlDbType.VarChar, 255, ParameterDirection.Input, True, _
            0, 0, "", DataRowVersion.Proposed, Me.MyFormname))
            lcmd.Parameters.Add(New SqlClient.SqlParameter("@objecttype", SqlDbType.VarChar, 255, ParameterDirection.Input, True, _
            0, 0, "", DataRowVersion.Proposed, Me.MySecurityObjecttype))
            lcmd.Parameters.Add(New SqlClient.SqlParameter("@object", SqlDbType.VarChar, 255, ParameterDirection.Input, True, _
            0, 0, "", DataRowVersion.Proposed, Me.MySecurityObject))
            lcmd.Parameters.Add(New SqlClient.SqlParameter("@objectitem", SqlDbType.VarChar, 255, ParameterDirection.Input, True, _
            0, 0, "", DataRowVersion.Proposed, Me.MySecurityObjectItem))
            lcmd.Parameters.Add(New SqlClient.SqlParameter("@objexists", SqlDbType.Int, 4, ParameterDirection.Output, True, _
            0, 0, "", DataRowVersion.Proposed, 0))
            lcmd.Connection.Open()
            lcmd.ExecuteNonQuery()
            If lcmd.Parameters("@objexists").Value > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Exit Try
        Finally
            ' Finally closes the shared connection whether the call succeeded or failed.
            lcmd.Connection.Close()
        End Try
    End Function
End Class
'Hilfsklasse um DimControl-Collections aufbauen zu können
Public Class ControlsCollection
    ''' <summary>
    ''' Shared, so each new ControlsCollection replaces the list seen by every instance;
    ''' ControlWalker adds to it directly.
    ''' </summary>
    Private Shared m_controls As Collection

    ' Alle Controls laden.
    Public Sub New(ByVal myForm As Form)
        m_controls = New Collection
        Dim ctlWalker As ControlWalker
        ' Call the recursive subr to walk the control tree. 
        ctlWalker = New ControlWalker(myForm)
    End Sub

    ' collection containing all the controls on the given form
    Public ReadOnly Property Controls() As Microsoft.VisualBasic.Collection
        Get
            Return m_controls
        End Get
    End Property

    ' Find all of the controls with the given name.
    Public Function FindControl(ByVal ctlname As String) As Boolean
        Dim ctl As Control
        ' Collection indexes start at 1. Names are compared case-insensitively through UCase, and
        ' if nothing matches, the loop ends without a Return and the function yields False.
        For i As Integer = 1 To m_controls.Count
            ctl = CType(m_controls(i), Control)
            If UCase(ctl.Name) = UCase(ctlname) Then
                Return True
            End If
        Next
    End Function

    ' Recursive control tree walker.
    Private Class ControlWalker
        Private mContainer As Object
        Public Sub New(ByVal Container As Object)
            Dim ctl As Control
            Dim hasChildren As Boolean
            Dim newWalk As ControlWalker
            ' HasChildren and Controls are called late-bound on the container. The form itself is
            ' never added; each child is added before its own children are walked, so parents
            ' precede their descendants.
            hasChildren = Container.haschildren
            If hasChildren Then
                For Each ctl In Container.controls
                    m_controls.Add(ctl)
                    hasChildren = ctl.HasChildren
                    If hasChildren Then
                        newWalk = New ControlWalker(ctl)
                    End If
                Next
            End If
        End Sub

    End Class
End Class
End Namespace
