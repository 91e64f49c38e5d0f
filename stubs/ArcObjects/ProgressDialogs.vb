' Stands in for the host's API (ArcObjects): progress dialogs as plain holders of their settings;
' the stand-in shows no progress window.
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Framework

    Public Class ProgressDialogFactory
        Implements IProgressDialogFactory
        ''' <summary>
        ''' The stub ignores parentWnd; ArcObjects uses it as the window that owns the dialog.
        ''' </summary>
        Public Function Create(ByVal trackCancel As ITrackCancel, ByVal parentWnd As Integer) As IStepProgressor Implements IProgressDialogFactory.Create
            Return New ProgressDialog With {.TrackCancel = trackCancel}
        End Function
    End Class

    Public Class ProgressDialog
        Implements IProgressDialog2, IStepProgressor
        Public TrackCancel As ITrackCancel
        Private m_cancelEnabled As Boolean, m_description As String = "", m_title As String = ""
        Private m_animation As esriProgressAnimationTypes, m_visible As Boolean
        Private m_min, m_max, m_step, m_pos As Integer, m_message As String = ""

        Public Property CancelEnabled() As Boolean Implements IProgressDialog2.CancelEnabled
            Get
                Return m_cancelEnabled
            End Get
            Set(ByVal v As Boolean)
                m_cancelEnabled = v
            End Set
        End Property
        Public Property Description() As String Implements IProgressDialog2.Description
            Get
                Return m_description
            End Get
            Set(ByVal v As String)
                m_description = v
            End Set
        End Property
        Public Property Title() As String Implements IProgressDialog2.Title
            Get
                Return m_title
            End Get
            Set(ByVal v As String)
                m_title = v
            End Set
        End Property
        Public Property Animation() As esriProgressAnimationTypes Implements IProgressDialog2.Animation
            Get
                Return m_animation
            End Get
            Set(ByVal v As esriProgressAnimationTypes)
                m_animation = v
            End Set
        End Property
        ''' <summary>
        ''' Only sets a flag in this stub, and no window appears; ArcObjects shows the progress
        ''' dialog.
        ''' </summary>
        Public Sub ShowDialog() Implements IProgressDialog2.ShowDialog
            m_visible = True
        End Sub
        Public Sub HideDialog() Implements IProgressDialog2.HideDialog
            m_visible = False
        End Sub
        Public Property MinRange() As Integer Implements IStepProgressor.MinRange
            Get
                Return m_min
            End Get
            Set(ByVal v As Integer)
                m_min = v
            End Set
        End Property
        Public Property MaxRange() As Integer Implements IStepProgressor.MaxRange
            Get
                Return m_max
            End Get
            Set(ByVal v As Integer)
                m_max = v
            End Set
        End Property
        Public Property StepValue() As Integer Implements IStepProgressor.StepValue
            Get
                Return m_step
            End Get
            Set(ByVal v As Integer)
                m_step = v
            End Set
        End Property
        Public Property Position() As Integer Implements IStepProgressor.Position
            Get
                Return m_pos
            End Get
            Set(ByVal v As Integer)
                m_pos = v
            End Set
        End Property
        Public Property Message() As String Implements IStepProgressor.Message
            Get
                Return m_message
            End Get
            Set(ByVal v As String)
                m_message = v
            End Set
        End Property
        Public Sub [Step]() Implements IStepProgressor.Step
            m_pos = Math.Min(m_pos + m_step, m_max)
        End Sub
    End Class
End Namespace
