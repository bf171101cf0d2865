' Wraps the form's progress bar so callers can advance it one step, add an arbitrary increment,
' set its maximum, or fill it completely.
Option Strict On
Option Explicit On

Public Class frmProgress

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    Public Sub PerformStep()
        ProgressBar1.PerformStep()
    End Sub

    Public Sub Complete()
        ' Fills the bar at once, whatever steps were taken before.
        ProgressBar1.Value = ProgressBar1.Maximum
    End Sub

    Public WriteOnly Property Increment() As Integer
        Set(ByVal Value As Integer)
            ProgressBar1.Increment(Value)
        End Set
    End Property

    Public WriteOnly Property SetMaximum() As Integer
        Set(ByVal Value As Integer)
            ProgressBar1.Maximum = Value
        End Set
    End Property
End Class
