Imports System.IO
Imports System.Runtime.ExceptionServices
Imports System.Windows.Forms

''' <summary>
''' Gives each test an empty licence store of its own (the stand-in keeps codes under XDG_CONFIG_HOME).
''' </summary>
Public MustInherit Class StoreTest
    Implements IDisposable

    Protected Const TrialCode1304 As String = "FgIAADfdE/N+X80BHgB13QM9hgcenSPkr2F7AGeYAbC7a8+8aG2TwS9AsHXR0zhxZ/RkzjorsInn8ZvXZQA="

    Private ReadOnly _store As String = Path.Combine(Path.GetTempPath(), "seculib-tests-" & Guid.NewGuid().ToString("N"))

    Protected Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _store)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(_store) Then Directory.Delete(_store, True)
    End Sub

    ''' <summary>
    ''' Calls show, which opens the fRegister dialog modally, runs act on the open dialog and closes it.
    ''' </summary>
    Protected Shared Sub Drive(ByVal show As Action, ByVal act As Action(Of Form))
        Dim failure As ExceptionDispatchInfo = Nothing
        Using timer As New Timer() With {.Interval = 300}
            AddHandler timer.Tick,
                Sub()
                    timer.Stop()
                    Dim dialog As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                    Try
                        act(dialog)
                    Catch ex As Exception
                        failure = ExceptionDispatchInfo.Capture(ex)
                    End Try
                    dialog.Close()
                End Sub
            timer.Start()
            show()
        End Using
        If failure IsNot Nothing Then failure.Throw()
    End Sub

    ''' <summary>
    ''' The dialog's control with the given designer name.
    ''' </summary>
    Protected Shared Function Ctl(Of T As Control)(ByVal dialog As Form, ByVal name As String) As T
        Return CType(dialog.Controls.Find(name, True)(0), T)
    End Function

End Class
