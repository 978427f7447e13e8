Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Reporting20.QUAVAREL.VV.DB

Namespace QUAVAREL.Auswertung.VV.DB
''' <summary>
''' A parameter set that an employee saved for a report.
''' </summary>
Public Class clsMitarbeiter_Auswertungsparameter
    Public Property cpMainConnectionProvider As clsConnectionProvider
    ''' <summary>
    ''' Only Delete reads this key. Insert neither sends it nor reads the new row's number back, so
    ''' after an insert it still holds whatever was set before.
    ''' </summary>
    Public Property iMitarbeiter_AuswertungsparameterNr As SqlInt32
    Public Property iAuswertungnr As SqlInt32
    Public Property iMitarbeiternr As SqlInt32
    Public Property sBeschreibung As SqlString
    Public Property sParameterdaten As SqlString
    Public Property sTitelzeile1 As SqlString
    Public Property sTitelzeile2 As SqlString
    Public Property sSQLWhere As SqlString
    Public Property bParamPrint As SqlBoolean

    ''' <summary>
    ''' Sends every field except the key as a procedure parameter. The result is always True,
    ''' because a database error comes from Run_Procedure as an exception and never as False. Unset
    ''' SqlTypes fields go in as their Null values.
    ''' </summary>
    Public Function Insert() As Boolean
        cpMainConnectionProvider.Run_Procedure("dbo.pr_Mitarbeiter_Auswertungsparameter_Insert",
            New SqlParameter("@iAuswertungnr", iAuswertungnr), New SqlParameter("@iMitarbeiternr", iMitarbeiternr),
            New SqlParameter("@sBeschreibung", sBeschreibung), New SqlParameter("@sParameterdaten", sParameterdaten),
            New SqlParameter("@sTitelzeile1", sTitelzeile1), New SqlParameter("@sTitelzeile2", sTitelzeile2),
            New SqlParameter("@sSQLWhere", sSQLWhere), New SqlParameter("@bParamPrint", bParamPrint))
        Return True
    End Function

    ''' <summary>
    ''' Deletes by iMitarbeiter_AuswertungsparameterNr alone and ignores the other fields. As with
    ''' Insert, failure surfaces only as an exception.
    ''' </summary>
    Public Function Delete() As Boolean
        cpMainConnectionProvider.Run_Procedure("dbo.pr_Mitarbeiter_Auswertungsparameter_Delete",
            New SqlParameter("@iMitarbeiter_AuswertungsparameterNr", iMitarbeiter_AuswertungsparameterNr))
        Return True
    End Function
End Class
End Namespace
