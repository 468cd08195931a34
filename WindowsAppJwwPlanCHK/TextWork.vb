' Holds drawing text settings (area flag, sixteen layer scales, width/height/depth texts, scale
' ratio) and splits a drawing's space-separated layer and scale text into sixteen fields.
Partial Public Class TextWork
    ''' <summary>エリアフラグ。1=平面　2=流し台記号　3=換気扇のサイズ記号</summary>
    Private _AreaFlg As Integer
    Public Property AreaFlg() As Integer
        Set(value As Integer)
            _AreaFlg = value
        End Set
        Get
            Return _AreaFlg
        End Get
    End Property
    Private _layerScales(15) As Double

    Private _widthTexts(9), _heightTexts(9), _depthTexts(9) As String

    '計算時の縮尺率（現在の縮尺に対しての図面の縮尺率）
    Private iCngScale As Double

    Private returnPnt(2) As Double

    ''' <summary>
    ''' 図面-Textの「レイヤ、組番号、画層尺」を分割
    ''' </summary>
    ''' <param name="sLayerScale"></param>
    ''' <returns>分割した画層尺の配列</returns>
    Public Function LayerSep(ByVal sLayerScale As String) As String()
        ' Holds the positions of the sixteen spaces that bound the fields.
        Dim ipL(15) As Integer
        Dim sLScale(15) As String

        Dim i As Integer
        i = 0

        'レイヤ-組番号
        ipL(0) = sLayerScale.IndexOf(" ", 2)
        For i = 1 To 15
            ipL(i) = sLayerScale.IndexOf(" ", ipL(i - 1) + 1)
        Next i

        '未定義0以外の"画層,尺度"を分離
        For i = 0 To 14
            ' Each field lies between two consecutive spaces, e.g. spaces at 5 and 9 give
            ' Substring(6, 3).
            sLScale(i) = sLayerScale.Substring(ipL(i) + 1, ipL(i + 1) - ipL(i) - 1)
        Next i

        '未定義の尺度
        i = 15
        ' The last field runs from the sixteenth space to the end, keeping that space.
        sLScale(i) = sLayerScale.Substring(ipL(i))

        LayerSep = sLScale

    End Function

End Class
