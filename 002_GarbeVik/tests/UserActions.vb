Imports System.Windows.Forms

''' <summary>
''' Acts on a dialog as its user would: a timer waits for an open form of the given type, then
''' hands it to act (which reads it and presses a button) once.
''' </summary>
Module UserActions
    Public Function WhenOpen(Of T As Form)(ByVal act As Action(Of T)) As Timer
        Dim tm As New Timer With {.Interval = 100}
        AddHandler tm.Tick, Sub()
                                For Each f As Form In Application.OpenForms
                                    If TypeOf f Is T AndAlso f.Visible Then
                                        tm.Stop()
                                        act(CType(f, T))
                                        Return
                                    End If
                                Next
                            End Sub
        tm.Start()
        Return tm
    End Function

    ''' <summary>Runs a call that fails, closes its error dialog as its user would and gives what it showed.</summary>
    Public Function Failing(Of T)(ByVal act As Func(Of T), ByRef shown As String) As T
        Dim text As String = Nothing
        Using WhenOpen(Of GarbeVik.frmErrHandle)(Sub(f)
                                                     text = f.txtErrorDescription.Text
                                                     f.cmdDong.PerformClick()
                                                 End Sub)
            Failing = act()
        End Using
        shown = text
    End Function
End Module
