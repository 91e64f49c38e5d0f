Namespace ETwizard
''' <summary>
''' Wizard control library (own code): one page of a <see cref="Wizard"/>, a panel whose flags set
''' the wizard's Back, Next and Finish buttons and whose HelpText the wizard shows while it is the
''' current page.
''' </summary>
Public Class WizardPage
    Inherits Panel

    Private m_BackEnabled As Boolean = True
    Private m_NextEnabled As Boolean = True
    Private m_FinishEnabled As Boolean
    Private m_HelpText As String = ""

    Public Property BackEnabled() As Boolean
        Get
            Return m_BackEnabled
        End Get
        Set(ByVal value As Boolean)
            m_BackEnabled = value
            Changed(False)
        End Set
    End Property

    Public Property NextEnabled() As Boolean
        Get
            Return m_NextEnabled
        End Get
        Set(ByVal value As Boolean)
            m_NextEnabled = value
            Changed(False)
        End Set
    End Property

    Public Property FinishEnabled() As Boolean
        Get
            Return m_FinishEnabled
        End Get
        Set(ByVal value As Boolean)
            m_FinishEnabled = value
            Changed(False)
        End Set
    End Property

    Public Property HelpText() As String
        Get
            Return m_HelpText
        End Get
        Set(ByVal value As String)
            m_HelpText = value
            Changed(True)
        End Set
    End Property

    ' The wizard holding this page shows the change at once when the page is its current one.
    Private Sub Changed(ByVal helpChanged As Boolean)
        Dim owner As Wizard = TryCast(Parent, Wizard)
        If owner IsNot Nothing Then owner.ShowState(Me, helpChanged)
    End Sub
End Class
End Namespace
