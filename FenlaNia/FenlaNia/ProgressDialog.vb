Namespace FenlaNia
''' <summary>
''' The result box each wizard shows, modal, after its work: one result text and OK. The wizards
''' write the text under different names (labelComplete, txtResult, lblResult, txtMessage,
''' lblResultName); all of them are this one label.
''' </summary>
Public Class ProgressDialog
    Inherits System.Windows.Forms.Form

    Public labelComplete As New Label With {.Bounds = New Rectangle(12, 12, 320, 60)}
    Private cmdOK As New Button With {.Text = "OK", .DialogResult = Windows.Forms.DialogResult.OK, .Bounds = New Rectangle(257, 80, 75, 25)}

    Public Sub New()
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(344, 117)
        Me.Controls.Add(labelComplete)
        Me.Controls.Add(cmdOK)
        Me.AcceptButton = cmdOK
    End Sub

    Public ReadOnly Property txtResult() As Label
        Get
            Return labelComplete
        End Get
    End Property

    Public ReadOnly Property lblResult() As Label
        Get
            Return labelComplete
        End Get
    End Property

    Public ReadOnly Property txtMessage() As Label
        Get
            Return labelComplete
        End Get
    End Property

    Public ReadOnly Property lblResultName() As Label
        Get
            Return labelComplete
        End Get
    End Property
End Class
End Namespace
