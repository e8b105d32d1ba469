Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: while it lives, a Windows Forms timer closes every message box that opens on the
''' test's thread and keeps its texts, so a test can run code that shows one. Every other open
''' form is handed to OtherForm, where a test answers its dialog.
''' </summary>
Public Class MessageBoxCloser
    Implements IDisposable

    Private WithEvents m_Timer As New Timer With {.Interval = 50}
    Public ReadOnly Texts As New List(Of String)
    Public OtherForm As Action(Of Form)

    Public Sub New()
        m_Timer.Start()
    End Sub

    Private Sub m_Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If frm.GetType().Name.Contains("MessageBox") Then
                Dim strings = frm.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String))
                Texts.Add(frm.Text & "|" & String.Join("|", strings.Select(Function(f) CStr(f.GetValue(frm)))))
                frm.Close()
            ElseIf OtherForm IsNot Nothing Then
                OtherForm(frm)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Dispose()
    End Sub
End Class
