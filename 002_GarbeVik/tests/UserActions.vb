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
End Module
