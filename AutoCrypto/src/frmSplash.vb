''' <summary>
''' Topmost processing notice; ControlBox is off, so it has no close button.
''' </summary>
Public Class frmSplash

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化処理を追加します。

    End Sub

End Class
