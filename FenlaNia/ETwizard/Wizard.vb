Namespace ETwizard
''' <summary>
''' Wizard control library (own code): a wizard of ordered pages with Help, Back, Next, Finish and
''' Cancel buttons. The title line shows HelpTitle; labDescription, beside the pages, shows the
''' current page's HelpText, and the forms write their error lines into it. Back and Next switch
''' pages (Next raises OnMoveNext with the page entered); Help, Cancel and Finish only raise their
''' events, the form does the rest. The buttons follow the current page's flags.
''' </summary>
Public Class Wizard
    Inherits UserControl

    Public Event HelpClick()
    Public Event CancelClick()
    Public Event FinishClick()
    ''' <summary>Raised after Next has entered a page, with that page (then also CurrentPage).</summary>
    Public Event OnMoveNext(ByVal page As WizardPage)

    ''' <summary>The pages in order; pages are also added to Controls.</summary>
    Public ReadOnly Property Pages() As New List(Of WizardPage)
    ''' <summary>Index in Pages of the page shown first.</summary>
    Public Property StartItemIndex() As Integer

    Public labDescription As New Label With {.Bounds = New Rectangle(292, 50, 166, 200)}
    Private labTitle As New Label With {.Bounds = New Rectangle(4, 4, 452, 40), .Font = New Font("Arial", 10.0!, FontStyle.Bold)}
    Private WithEvents cmdHelp As New Button With {.Text = "Help", .Bounds = New Rectangle(0, 262, 75, 25)}
    Private WithEvents cmdBack As New Button With {.Text = "< Back", .Bounds = New Rectangle(152, 262, 75, 25)}
    Private WithEvents cmdNext As New Button With {.Text = "Next >", .Bounds = New Rectangle(229, 262, 75, 25)}
    Private WithEvents cmdFinish As New Button With {.Text = "Finish", .Bounds = New Rectangle(306, 262, 75, 25)}
    Private WithEvents cmdCancel As New Button With {.Text = "Cancel", .Bounds = New Rectangle(383, 262, 75, 25)}
    Private m_CurrentPage As WizardPage

    Public Sub New()
        Size = New Size(460, 290)
        Controls.AddRange(New Control() {labTitle, labDescription, cmdHelp, cmdBack, cmdNext, cmdFinish, cmdCancel})
    End Sub

    Public Property HelpTitle() As String
        Get
            Return labTitle.Text
        End Get
        Set(ByVal value As String)
            labTitle.Text = value
        End Set
    End Property

    ''' <summary>The page shown; the start page until Back or Next moves on.</summary>
    Public ReadOnly Property CurrentPage() As WizardPage
        Get
            If m_CurrentPage Is Nothing AndAlso StartItemIndex < Pages.Count Then EnterPage(Pages(StartItemIndex))
            Return m_CurrentPage
        End Get
    End Property

    ' Reading CurrentPage enters the start page before the wizard is first shown.
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim startPage As WizardPage = CurrentPage
        MyBase.OnLoad(e)
    End Sub

    ' The form's font scaling grows the parts but not the wizard (its designer size is also its
    ' maximum), so the buttons are kept along the bottom, the pages above them and the description
    ' beside the pages.
    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
        MyBase.OnLayout(e)
        Dim bottom As Integer = ClientSize.Height - cmdNext.Height
        Dim right As Integer = 0
        Dim buttons() As Button = {cmdCancel, cmdFinish, cmdNext, cmdBack}
        For i As Integer = 0 To buttons.Length - 1
            buttons(i).Location = New Point(ClientSize.Width - (i + 1) * (cmdNext.Width + 2), bottom)
        Next
        cmdHelp.Location = New Point(0, bottom)
        labTitle.Width = ClientSize.Width - labTitle.Left
        For Each p As WizardPage In Pages
            If p.Bottom > bottom - 4 Then p.Height = bottom - 4 - p.Top
            right = Math.Max(right, p.Right)
        Next
        labDescription.Bounds = Rectangle.FromLTRB(right + 6, labTitle.Bottom + 4, ClientSize.Width, bottom - 4)
    End Sub

    Private Sub EnterPage(ByVal page As WizardPage)
        m_CurrentPage = page
        For Each p As WizardPage In Pages
            p.Visible = p Is page
        Next
        labDescription.ForeColor = SystemColors.ControlText
        ShowState(page, True)
    End Sub

    ''' <summary>Shows a page's flags (and its help text) when it is the current page.</summary>
    Friend Sub ShowState(ByVal page As WizardPage, ByVal helpChanged As Boolean)
        If page IsNot m_CurrentPage Then Exit Sub
        Dim i As Integer = Pages.IndexOf(page)
        If helpChanged Then labDescription.Text = page.HelpText
        cmdBack.Enabled = page.BackEnabled AndAlso i > 0
        cmdNext.Enabled = page.NextEnabled AndAlso i < Pages.Count - 1
        cmdFinish.Enabled = page.FinishEnabled
    End Sub

    Private Sub cmdBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdBack.Click
        Dim i As Integer = Pages.IndexOf(CurrentPage)
        If i > 0 Then EnterPage(Pages(i - 1))
    End Sub

    Private Sub cmdNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNext.Click
        Dim i As Integer = Pages.IndexOf(CurrentPage)
        If i < Pages.Count - 1 Then
            EnterPage(Pages(i + 1))
            RaiseEvent OnMoveNext(m_CurrentPage)
        End If
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHelp.Click
        RaiseEvent HelpClick()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        RaiseEvent CancelClick()
    End Sub

    Private Sub cmdFinish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdFinish.Click
        RaiseEvent FinishClick()
    End Sub
End Class
End Namespace
