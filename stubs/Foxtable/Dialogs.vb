' Stand-in for the host program (not the real host): answers the real WinForms dialogs from the
' answers typed beforehand, in order, and prints each dialog's text. It runs in Application.Idle,
' which Mono raises in a modal dialog's loop, and reads Mono's private fields of its dialog forms.
Imports System.Reflection
Imports System.Windows.Forms

Namespace Foxtable

    Public Class Dialogs
        Public Shared ReadOnly Answers As New Queue(Of String)
        Private Shared installed As Boolean
        Private Const Hidden As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

        Public Shared Sub Install()
            If installed Then Return
            installed = True
            AddHandler Application.Idle, AddressOf OnIdle
        End Sub

        Private Shared Sub OnIdle(ByVal sender As Object, ByVal e As EventArgs)
            For Each f As System.Windows.Forms.Form In Application.OpenForms
                If f.Visible AndAlso f.Modal AndAlso f.DialogResult = DialogResult.None Then
                    Answer(f, If(Answers.Count = 0, "", Answers.Dequeue()))
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>A message box takes yes/no/ok/cancel (none: its first button); a file or folder dialog a path (none: Cancel).</summary>
        Private Shared Sub Answer(ByVal f As System.Windows.Forms.Form, ByVal a As String)
            Dim t = f.GetType()
            If t.Name = "MessageBoxForm" Then
                Dim r As DialogResult
                If Not [Enum].TryParse(a, True, r) Then r = If(CType(t.GetField("msgbox_buttons", Hidden).GetValue(f), MessageBoxButtons) = MessageBoxButtons.YesNo, DialogResult.Yes, DialogResult.OK)
                Host.Print("[消息] " & CStr(t.GetField("msgbox_text", Hidden).GetValue(f)) & " -> " & r.ToString())
                f.DialogResult = r
                Return
            End If
            Dim ok = a > "" AndAlso Not a.Equals("cancel", StringComparison.OrdinalIgnoreCase)
            Dim dialog = t.GetField("owner", Hidden).GetValue(f)
            If TypeOf dialog Is FileDialog Then
                Dim fd = CType(dialog, FileDialog)
                Host.Print("[" & dialog.GetType().Name & "] " & fd.Filter & " -> " & If(ok, a, "Cancel"))
                If ok Then
                    fd.FileName = a
                    GetType(FileDialog).GetField("disable_form_closed_event", Hidden).SetValue(fd, True)
                End If
            Else
                Host.Print("[FolderBrowserDialog] " & CType(dialog, FolderBrowserDialog).Description & " -> " & If(ok, a, "Cancel"))
                If ok Then CType(dialog, FolderBrowserDialog).SelectedPath = a
            End If
            f.DialogResult = If(ok, DialogResult.OK, DialogResult.Cancel)
        End Sub
    End Class

End Namespace
