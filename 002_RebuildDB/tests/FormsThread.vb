Option Strict On
Option Explicit On

Imports System.Collections.Concurrent
Imports System.Threading
Imports System.Threading.Tasks

''' <summary>
''' One STA thread for every form of the tests, as the program has one: Mono's Windows Forms hands
''' BackgroundWorker's events to the first thread that made a control, so that thread must live on.
''' </summary>
Friend Module FormsThread
    Private ReadOnly pv_colWork As New BlockingCollection(Of Action)

    Sub New()
        Dim thrForms As New Thread(Sub()
                                       For Each actWork As Action In pv_colWork.GetConsumingEnumerable()
                                           actWork()
                                       Next
                                   End Sub)
        thrForms.IsBackground = True
        thrForms.SetApartmentState(ApartmentState.STA)
        thrForms.Start()
    End Sub

    ''' <summary>
    ''' Runs the work on the forms' thread; the task ends when it does.
    ''' </summary>
    Friend Function RunOnFormsThread(ByVal actWork As Action) As Task
        Dim tcsDone As New TaskCompletionSource(Of Boolean)
        pv_colWork.Add(Sub()
                           Try
                               actWork()
                               tcsDone.SetResult(True)
                           Catch ex As Exception
                               tcsDone.SetException(ex)
                           End Try
                       End Sub)
        Return tcsDone.Task
    End Function
End Module
