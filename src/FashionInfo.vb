'リストボックスに表示する服の情報
Public Class FashionInfo
    ''' <summary>
    ''' Plain auto-properties with no checks: any value is kept, Nothing or negative alike.
    ''' </summary>
    Public Property 画像名 As String
    Public Property 幅 As Double
    Public Property 高さ As Double
End Class
