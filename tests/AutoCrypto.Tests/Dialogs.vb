Imports System.Reflection

''' <summary>
''' Answers the programs' modal dialogs from the test: a WinForms timer made on the test thread
''' ticks inside every modal loop, finds the open dialog and presses what the test asked for.
''' A dialog no rule fits is recorded in Unexpected and closed with its safest button.
''' </summary>
Public Class Dialogs
    Implements IDisposable

    Private ReadOnly tmr As New Timer()
    Private ReadOnly rules As New List(Of KeyValuePair(Of String, Func(Of Form, Boolean)))
    Public ReadOnly Seen As New List(Of String)
    Public ReadOnly Unexpected As New List(Of String)

    Public Sub New()
        tmr.Interval = 100
        AddHandler tmr.Tick, AddressOf OnTick
        tmr.Start()
    End Sub

    ''' <summary>A message box whose title or text holds match is answered with the button named.</summary>
    Public Function Answer(ByVal match As String, ByVal button As String) As Dialogs
        rules.Add(New KeyValuePair(Of String, Func(Of Form, Boolean))(match, Function(f) Press(f, button)))
        Return Me
    End Function

    ''' <summary>A form whose title holds match is handled by the action given.</summary>
    Public Function Handle(Of T As Form)(ByVal match As String, ByVal action As Action(Of T)) As Dialogs
        rules.Add(New KeyValuePair(Of String, Func(Of Form, Boolean))(match,
            Function(f)
                If Not TypeOf f Is T Then Return False
                action(DirectCast(f, T))
                Return True
            End Function))
        Return Me
    End Function

    ''' <summary>A password dialog whose title holds match gets both boxes filled and OK.</summary>
    Public Function Password(ByVal match As String, ByVal first As String, Optional ByVal second As String = Nothing) As Dialogs
        Return Handle(Of AutoCrypto.frmPassword)(match,
            Sub(f)
                f.tbxPassword.Text = first
                f.tbxPasswordCheck.Text = If(second, first)
                f.btnOK.PerformClick()
            End Sub)
    End Function

    ''' <summary>A file or folder dialog: the file name is typed and the accepting button pressed.</summary>
    Public Function File(ByVal match As String, ByVal path As String) As Dialogs
        rules.Add(New KeyValuePair(Of String, Func(Of Form, Boolean))(match,
            Function(f)
                For Each c As Control In AllControls(f)
                    If TypeOf c Is ComboBox AndAlso c.GetType() Is GetType(ComboBox) AndAlso c.Visible Then c.Text = path
                Next
                Return Press(f, "Save") OrElse Press(f, "Open") OrElse Press(f, "OK")
            End Function))
        Return Me
    End Function

    ''' <summary>The folder dialog given (Browse For Folder) returns path with OK.</summary>
    Public Function Folder(ByVal dialog As FolderBrowserDialog, ByVal path As String) As Dialogs
        rules.Add(New KeyValuePair(Of String, Func(Of Form, Boolean))("Browse For Folder",
            Function(f)
                GetType(FolderBrowserDialog).GetField("selectedPath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(dialog, path)
                Return Press(f, "OK")
            End Function))
        Return Me
    End Function

    Public Function Texts(ByVal match As String) As Integer
        Return Seen.FindAll(Function(s) s.Contains(match)).Count
    End Function

    Private Sub OnTick(ByVal sender As Object, ByVal e As EventArgs)
        ' The newest form first, so a message box shown over a dialog is answered before it.
        Dim forms As New ArrayList(Application.OpenForms)
        forms.Reverse()
        For Each f As Form In forms
            If Not f.Modal OrElse Not f.Visible Then Continue For
            Dim text As String = f.Text & "|" & MessageText(f)
            Seen.Add(text)
            Dim handled As Boolean = False
            For Each rule In rules
                If text.Contains(rule.Key) AndAlso rule.Value(f) Then
                    handled = True
                    Exit For
                End If
            Next
            If Not handled Then
                Unexpected.Add(text)
                If Not (Press(f, "Cancel") OrElse Press(f, "取消") OrElse Press(f, "キャンセル") OrElse Press(f, "No") OrElse Press(f, "OK")) Then f.Close()
            End If
            Return
        Next
    End Sub

    Private Shared Function MessageText(ByVal f As Form) As String
        Dim fld As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If fld Is Nothing Then Return ""
        Return CStr(fld.GetValue(f))
    End Function

    Private Shared Function Press(ByVal f As Form, ByVal button As String) As Boolean
        For Each c As Control In AllControls(f)
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "").StartsWith(button) AndAlso c.Enabled Then
                DirectCast(c, Button).PerformClick()
                Return True
            End If
        Next
        Return False
    End Function

    Private Shared Function AllControls(ByVal parent As Control) As List(Of Control)
        Dim all As New List(Of Control)
        For Each c As Control In parent.Controls
            all.Add(c)
            all.AddRange(AllControls(c))
        Next
        Return all
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        tmr.Stop()
        tmr.Dispose()
    End Sub

End Class
