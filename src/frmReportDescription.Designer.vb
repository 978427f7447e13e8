<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReportDescription
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReportDescription))
        Me.txtbeschreibung = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtbeschreibung
        '
        Me.txtbeschreibung.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtbeschreibung.Location = New System.Drawing.Point(12, 12)
        Me.txtbeschreibung.Multiline = True
        Me.txtbeschreibung.Name = "txtbeschreibung"
        Me.txtbeschreibung.ReadOnly = True
        Me.txtbeschreibung.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtbeschreibung.Size = New System.Drawing.Size(657, 470)
        Me.txtbeschreibung.TabIndex = 1
        Me.txtbeschreibung.TabStop = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(594, 501)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "&OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'frmReportDescription
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(681, 533)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.txtbeschreibung)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmReportDescription"
        Me.Text = "Auswertungsbeschreibung"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtbeschreibung As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
