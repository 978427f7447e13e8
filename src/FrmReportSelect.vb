' Declares the controls and form-level state of a Windows Forms dialog and ties its lifetime to a
' component container. Field initializers create the helper objects and capture the current
' Windows identity each time a form instance is built, before the constructor body runs. The
' constructor then runs InitializeComponent, and Dispose releases the container before handing
' over to the base form.
Imports C1.Win.C1Report
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO.TextFieldParser
Imports Microsoft.VisualBasic.FileIO
Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmReportSelect
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new control to one moves any Handles-bound
    ''' handlers to that control, so replacing a control keeps its handlers attached.
    ''' </summary>
    Friend WithEvents BtnParamDel4 As System.Windows.Forms.Button
    Friend WithEvents BtnParamDel3 As System.Windows.Forms.Button
    Friend WithEvents BtnParamDel2 As System.Windows.Forms.Button
    Friend WithEvents BtnParamDel1 As System.Windows.Forms.Button
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList

    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents ComboboxMAParameter As System.Windows.Forms.ComboBox
    Friend WithEvents btnDeleteSavedParam As System.Windows.Forms.Button
    Friend WithEvents grpBeschreibung As System.Windows.Forms.GroupBox
    Friend WithEvents txtbeschreibung As System.Windows.Forms.TextBox
    Friend WithEvents TreeContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AlleKnotenSchliessenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlleKnotenÖffnenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents grpdb As System.Windows.Forms.GroupBox
    Friend WithEvents grpcr As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtTitel2 As System.Windows.Forms.TextBox
    Friend WithEvents txtTitel1 As System.Windows.Forms.TextBox
    Friend WithEvents checkboxprintparam As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnEditSQL As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents TsBtnSuchArt As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStriptxtSuche As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents TSBtnSuche As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSBtnFilterAufheben As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSBtnPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSBtnNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSBtnFirst As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSBtnLast As System.Windows.Forms.ToolStripButton

#Region "Selektierung bestimmen"
    ''' <summary>
    ''' Each form instance creates its own object here as the field initializers run.
    ''' </summary>
    Dim auswertungen As New Reporting20.QUAVAREL.Auswertung.clsAuswertung

#End Region

#Region "Allgemeine Deklarationen"
    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so code can add to it without a null check.
    ''' </summary>
    Dim CtrlList As New List(Of Control)
    Dim splits() As String
    Dim dr As DataRow
    Dim s As String = "" '--> temporäre variable
    Dim SQLWhere As String = ""
    Friend selectPoint As New Point

    Private Auswertungsdaten As New DataTable

    Dim tt As New Reporting20.QUAVAREL.VV.Utils.clsToolTips 'für die Textzusammenstellung

    ''' <summary>
    ''' Starts False for every new form instance and keeps its value for the lifetime of that form.
    ''' </summary>
    Dim On_Load As Boolean = False

    Private DescriptionToolTip As New ToolTip

    Dim WhereModified As Boolean = False

    Dim sec As New QUAVAREL.VV.Utils.MySecurity


    Dim CurrentUser As String = ""

#End Region

#Region "Parameterspeicherung"
    ''' <summary>
    ''' This is a Microsoft.VisualBasic.Collection, so its items are indexed from 1 and can also be
    ''' looked up by string key.
    ''' </summary>
    Dim ParamCollection As New Collection 'für die Parameterspeicherung

#End Region

    Private paramvalue1 As String
    Private paramvalue2 As String
    Private paramvalue3 As String

    ''' <summary>
    ''' The principal is captured once, when the form is constructed, so later identity changes on
    ''' the thread are not reflected in it.
    ''' </summary>
    Private ouser As New System.Security.Principal.WindowsPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent)

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components can be Nothing when no designer component was registered, and the
            ' disposing check keeps the container out of finalizer-driven cleanup.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This sits in Finally so the base form is still disposed when releasing the container
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
