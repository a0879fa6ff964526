' Answers the modal windows the code opens (message boxes, file dialogs) from a timer on the
' test's thread, as a user would: records each message text and clicks the chosen button.
Imports System.Reflection

Public Class ReportDialogs
    Implements IDisposable

    Private ReadOnly m_Timer As New Timer With {.Interval = 50}
    ''' <summary>When each window was last answered.</summary>
    Private ReadOnly m_Answered As New Dictionary(Of Form, Date)
    ''' <summary>The texts of the message boxes answered so far.</summary>
    Public ReadOnly Property Messages As New List(Of String)
    ''' <summary>The button a message box is answered with.</summary>
    Public Property Answer As String = "OK"
    ''' <summary>The file a file dialog is answered with (Nothing: cancel).</summary>
    Public Property FileName As String

    Public Sub New()
        AddHandler m_Timer.Tick, AddressOf Tick
        m_Timer.Start()
    End Sub

    Private Shared Function Buttons(ByVal c As Control) As IEnumerable(Of Button)
        Return c.Controls.OfType(Of Button).Concat(c.Controls.Cast(Of Control).SelectMany(Function(x) Buttons(x)))
    End Function

    ''' <summary>
    ''' Answers each modal window, again when it is still open a second later (a click that came
    ''' before the window was ready). The click is posted, so that the tick ends first and the
    ''' timer can answer a window the click opens (the overwrite question of a save dialog).
    ''' </summary>
    Private Sub Tick(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso x.Visible AndAlso (Not m_Answered.ContainsKey(x) OrElse Now - m_Answered(x) > TimeSpan.FromSeconds(1))).ToList
            Dim first As Boolean = Not m_Answered.ContainsKey(f)
            m_Answered(f) = Now
            Dim text As FieldInfo = f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim button As Button
            If text IsNot Nothing Then
                If first Then Messages.Add(CStr(text.GetValue(f)))
                button = Buttons(f).First(Function(b) b.Text = Answer)
            ElseIf FileName Is Nothing Then
                button = Buttons(f).First(Function(b) b.Text = "Cancel")
            Else
                f.Controls.OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                button = Buttons(f).First(Function(b) b.Text = "Save" OrElse b.Text = "Open")
            End If
            f.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Timer.Dispose()
    End Sub
End Class
