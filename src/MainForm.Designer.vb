Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Erforderlich für den Windows Form-Designer
    Private components As System.ComponentModel.IContainer = Nothing

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Der Designer benötigt die folgende Prozedur
    'Kann mit dem Windows Form-Designer modifiziert werden.
    'Modifizieren Sie diese Prozedur nicht mit dem Code-Editor.
    Private Sub InitializeComponent()
        Me.FpsTimer = New System.Timers.Timer()
        CType(Me.FpsTimer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FpsTimer
        '
        Me.FpsTimer.SynchronizingObject = Me
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(642, 447)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WestWorld - [Version 5]"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.FpsTimer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents FpsTimer As System.Timers.Timer
End Class
