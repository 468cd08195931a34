''' <summary>
''' 配列・共有変数（TextWork、LineWork、ModelWork、Form1～3 が共有する）
''' </summary>
Public Module Hairetsu

    '********** 構造体 **********
    '座標点
    Public Structure POINT
        ''' <summary>
        ''' In SolidMake a point at exactly (0, 0) marks the end of a row of stPolylineIn, so
        ''' padding slots must stay at the origin.
        ''' </summary>
        Public ptX As Double
        Public ptY As Double
    End Structure

    '線分
    Public Structure Line
        ''' <summary>
        ''' For SolidMake's connecting lines, StPoint is the inner-outline point and EnPoint the
        ''' base-polygon vertex.
        ''' </summary>
        Public StPoint As POINT
        Public EnPoint As POINT
    End Structure

    '線分の集合（始点X,Y、終点X,Y）
    Public Structure LineType
        ''' <summary>
        ''' The four arrays run in parallel: index i of each gives one segment, and ChckLine resizes
        ''' all four together.
        ''' </summary>
        Public X1() As Double
        Public Y1() As Double
        Public X2() As Double
        Public Y2() As Double
    End Structure

    '三角形
    Public Structure Triangle
        ''' <summary>
        ''' SansyaMain puts the clipped vertex in TopPnt and its two neighbours in BasePntA and
        ''' BasePntB.
        ''' </summary>
        Public BasePntA As POINT
        Public BasePntB As POINT
        Public TopPnt As POINT
    End Structure

    '線・パスライン
    Public Structure ENTER_LINE
        Public Line As Line
        Public lg As String
        Public ly As String
        Public lc As Integer
        Public lt As Integer
        Public Scale As Double
        Public YFlg As Boolean
        Public StFlg As Integer
        Public EnFlg As Integer
    End Structure

    '点
    Public Structure ENTER_DOT
        Public Dot As POINT
        Public lg As String
        Public ly As String
        Public pn As Integer
        Public Scale As Double
    End Structure

    '円・円弧
    Public Structure CIRCLE
        Public ptX As Double
        Public ptY As Double
        Public Radius As Double
        Public StArc As Double
        Public EnArc As Double
        Public HnpArc As Double
        Public JikArc As Double
    End Structure

    Public Structure ENTER_CIRCLE
        Public Circle As CIRCLE
        Public lg As String
        Public ly As String
        Public lc As Integer
        Public lt As Integer
        Public Scale As Double
    End Structure

    '文字
    Public Structure MOJI
        Public ptX As Double
        Public ptY As Double
        Public angX As Double
        Public angY As Double
        Public EchMoji As String
    End Structure

    Public Structure ENTER_MOJI
        Public Moji As MOJI
        Public lg As String
        Public ly As String
        Public cn As Integer
        Public cn_f() As Double
        Public Scale As Double
    End Structure

    'ソリッド（多角形）
    Public Structure ENTER_SOLID
        Public PolyLine() As POINT
        Public lg As String
        Public ly As String
        Public lc As Integer
        Public Scale As Double
    End Structure

    'ソリッド（円・円弧）
    Public Structure CRCL_SOLID
        Public ptX As Double
        Public ptY As Double
        Public Radius As Double
        Public HnpPcnt As Double
        Public KeiArc As Double
        Public StrArc As Double
        Public ArcAng As Double
        Public ArcFlg As Integer
    End Structure

    Public Structure ENTER_SOLID_C
        Public Crcl_S As CRCL_SOLID
        Public lg As String
        Public ly As String
        Public lc As Integer
        Public Scale As Double
    End Structure

    'ソリッド（ドーナツ）
    Public Structure DONUT_SOLID
        Public ptX As Double
        Public ptY As Double
        Public Radius As Double
        Public HnpPcnt As Double
        Public KeiArc As Double
        Public StrArc As Double
        Public ArcAng As Double
        Public InnrR As Integer
    End Structure

    Public Structure ENTER_SOLID_O
        Public DONUT_S As DONUT_SOLID
        Public lg As String
        Public ly As String
        Public lc As Integer
        Public Scale As Double
    End Structure

    'ブロック
    Public Structure ENTER_BLOCK
        Public Point As POINT
        Public Name As String
        Public lg As String
        Public ly As String
        Public Scale As Double
    End Structure

    '記号
    Public Structure KIGOU
        Public Height As Double
    End Structure

    '候補線
    Public Structure CANDI_LINE
        ''' <summary>
        ''' Inum1 and Inum2 index points of the inner outline, and Jnum1 and Jnum2 vertices of the
        ''' base polygon; CnctLine1 joins Inum1 to Jnum1 and CnctLine2 joins Inum2 to Jnum2.
        ''' </summary>
        Public Inum1 As Integer
        Public Jnum1 As Integer
        Public Inum2 As Integer
        Public Jnum2 As Integer
        Public CnctLine1 As Line
        Public CnctLine2 As Line
    End Structure

    '候補領域
    Public Structure CANDI_RANGE
        ''' <summary>
        ''' A closed polygon: the last point joins back to point 0.
        ''' </summary>
        Public Range() As POINT
    End Structure

    '壁
    Public Structure WALL
        Public Scale As Double
        Public Width As Double
        Public Line1 As Line
        Public Line2 As Line
        Public StEdgeLine As Line
        Public EnEdgeLine As Line
        Public StEdge As Integer
        Public EnEdge As Integer
    End Structure

    'VB6 の色定数（白）
    Public Const vbWhite As Integer = &HFFFFFF

    '********** ファイル **********
    'Jw_cad 外部変形の受け渡しファイル（作業フォルダ）
    Public sFilePathJ As String = "JWC_TEMP.TXT"
    '設定入力（Form3）の保存ファイル
    Public sFilePathD2 As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JwwPlanCHKD2.txt")
    '色指定ファイル（"lcN" または Win32 色番号）
    Public sFilePathD3 As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JwwPlanCHKD3.txt")
    Public sArrayJ() As String
    ''' <summary>
    ''' Form3 keeps 19 entries here: group, layer, colour value, then the 16 custom colours of its
    ''' colour dialog.
    ''' </summary>
    Public sArrayD2() As String
    Public sArrayD3() As String

    '********** レイヤ・線属性 **********
    Public sLayerG As String
    Public sLayerY As String
    ''' <summary>
    ''' Set by Form2 or Form3 to the single hex digit typed, or to sLayerG when the entry is
    ''' rejected.
    ''' </summary>
    Public sCngLayerG As String
    Public sCngLayerY As String
    Public iLnClr As Integer
    Public iLnTyp As Integer
    Public iTxtType As Integer
    Public iCngTxtType As Integer
    ''' <summary>
    ''' Form1 writes the chosen colour here, and Form2's SetValues then replaces it with its spinner
    ''' value.
    ''' </summary>
    Public iCngLnClr As Integer
    Public iCngLnTyp As Integer
    Public siTxtTypeW As Single
    Public siTxtTypeH As Single
    Public siTxtTypeD As Single
    Public sTextH As Double
    Public stKigou2(0) As KIGOU
    Public iScale As Double
    ''' <summary>
    ''' May hold repeats; Form1 removes them and keeps only 1–9 and 101–109.
    ''' </summary>
    Public LcLst As New List(Of Integer)

    '********** 色 **********
    Public ClrStr As String
    ''' <summary>
    ''' Colour channels 0–255; ClrStr holds R + G × 256 + B × 65536 as decimal text.
    ''' </summary>
    Public NumR As Integer
    Public NumG As Integer
    Public NumB As Integer
    ''' <summary>
    ''' True when the colour file named a line colour number ("lc…") rather than an RGB value.
    ''' </summary>
    Public LineClrFlg As Boolean

    '********** 図面要素 **********
    Public stEnterDot() As ENTER_DOT
    Public stEnterLine() As ENTER_LINE
    Public stEnterPolyLine() As ENTER_LINE
    Public stEnterLineCnct() As ENTER_LINE
    Public stEnterCrcl() As ENTER_CIRCLE
    Public stEnterMojiH() As ENTER_MOJI
    Public stEnterMojiV() As ENTER_MOJI
    Public stEnterMojiS() As ENTER_MOJI
    Public stEnterSolid() As ENTER_SOLID
    Public stEnterSolid_C() As ENTER_SOLID_C
    Public stEnterSolid_E() As ENTER_SOLID_C
    Public stEnterSolid_O() As ENTER_SOLID_O
    Public stEnterSolid_G() As ENTER_SOLID_O
    Public stEnterBlock() As ENTER_BLOCK

    '********** 領域 **********
    Public stWall() As WALL
    Public stPreLine() As Line
    Public stPolylineRng(,) As POINT
    Public stPolylineRngIrk(,) As POINT
    ''' <summary>
    ''' Outer outline; SolidMake uses it as the base polygon for the first cut.
    ''' </summary>
    Public stPolylineOt() As POINT
    ''' <summary>
    ''' One row per inner outline, each row padded after its last point with (0, 0).
    ''' </summary>
    Public stPolylineIn(,) As POINT
    ''' <summary>
    ''' Filled by SolidMake with one carved region per row, in the order the regions are accepted.
    ''' </summary>
    Public stRange1(,) As POINT
    ''' <summary>
    ''' The polygon left after SolidMake's latest cut, reset to one (0, 0) point when a run fails.
    ''' </summary>
    Public stRange2() As POINT
    ''' <summary>
    ''' SansyaMain's output triangles, one per ear removed.
    ''' </summary>
    Public stTriAngle() As Triangle
    Public stTriAngleSum() As Triangle
    Public stCandiLine() As CANDI_LINE
    Public stCandiRange() As CANDI_RANGE
    ''' <summary>
    ''' The accepted pair's connecting lines, read when stRange2 is built.
    ''' </summary>
    Public CnctLine1 As Line
    Public CnctLine2 As Line
    ''' <summary>
    ''' ChckLine reads this set and compacts it in place.
    ''' </summary>
    Public stChckLine As LineType
    Public OptRgnNum As Integer
    Public IrkFlg As Boolean

    '********** ハッチング **********
    '線の角度（度）、組ピッチ、線ピッチ、1組の線数（1～3）
    Public LnAngl As Double
    Public GrpPtch As Double
    Public LnPtch As Double
    Public HtchType As Integer
    Public BaseLine As Line
    Public HtchLine1() As Line
    Public HtchLine2() As Line
    Public HtchLine3() As Line
    Public HtchLineSep1(,) As POINT
    Public HtchLineSep2(,) As POINT
    Public HtchLineSep3(,) As POINT

End Module
