Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Threading
Imports WindowsApplication1

' Mono's Windows Forms wants its UI on one thread: every form test runs its steps on this one.
Public Module Ui
    Private ReadOnly steps As New BlockingCollection(Of Action)
    ''' <summary>
    ''' Created on first use; the thread runs queued steps one at a time in order, and IsBackground
    ''' lets the test process exit while it waits for more.
    ''' </summary>
    Private ReadOnly worker As New Lazy(Of Thread)(
        Function()
            Dim t As New Thread(Sub()
                                    For Each s As Action In steps.GetConsumingEnumerable()
                                        s()
                                    Next
                                End Sub) With {.IsBackground = True}
            t.Start()
            Return t
        End Function)

    Public Sub OnUi(action As Action)
        Dim failure As Exception = Nothing
        Dim done As New ManualResetEventSlim()
        ' Reading Value starts the worker before the step is queued.
        Dim unused = worker.Value
        steps.Add(Sub()
                      Try
                          action()
                      Catch e As Exception
                          failure = e
                      Finally
                          done.Set()
                      End Try
                  End Sub)
        ' Blocks the test's thread until the step has run, so failure is read only after the step
        ' has set it.
        done.Wait()
        ' The original exception is kept as the inner exception.
        If failure IsNot Nothing Then Throw New Exception("UI step failed", failure)
    End Sub

    ' Runs action, closing each message box that it shows; gives their texts.
    Public Function Answering(action As Action) As List(Of String)
        Dim texts As New List(Of String)
        ' A Windows Forms timer ticks on its own thread only while that thread pumps messages; a
        ' modal box runs its own message loop, so ticks still come while action waits in it.
        Dim timer As New Windows.Forms.Timer() With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If f.Modal Then
                                           ' Any modal form is taken as a message box and read
                                           ' through its private msgbox_text field.
                                           texts.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                                           f.Close()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        action()
        timer.Stop()
        Return texts
    End Function

    ' The wizard as the program shows it.
    Public Function ShowWizard() As NuevoUsuario
        Dim form As New NuevoUsuario()
        form.Show()
        Return form
    End Function

    Public Function Field(Of T As Control)(form As Form, name As String) As T
        ' Searches nested containers too and takes the first match; a name with no match throws.
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Type(form As Form, name As String, text As String)
        ' Setting Text raises TextChanged as typing would, so the form's handlers run before this
        ' returns.
        Field(Of TextBox)(form, name).Text = text
    End Sub

    Public Function Click(form As Form, name As String) As List(Of String)
        Return Answering(Sub() Field(Of Button)(form, name).PerformClick())
    End Function
End Module
