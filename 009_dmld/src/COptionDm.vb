''' <summary>
''' DM読み込みのオプション。frmOption と frmFolderOpt が設定し、CdmInfo と frmDmTree が読む。
''' 初期値は frmOption のデザイナの既定（属性値の単位 mm）に合わせる。
''' </summary>
Public Class COptionDm

    Public Enum eZokuseiUnit
        Millimeter
        Centimeter
        Meter
    End Enum

    ''' <summary>
    ''' 未定義の地図記号の代替。値は CdmlUtil.dmSymbol の Select Case MapSym (0/1/2/3) に対応する。
    ''' </summary>
    Public Enum eMapSymbole
        NoSymbol = 0
        Circle = 1
        Point = 2
        Number = 3
    End Enum

    Public Enum eFolderSelct
        DmFile
        DmfFile
        SIN
        KihFile
        ALL
    End Enum

    Public Draw3D As Boolean = False
    Public AttributesEnabled As Boolean = False
    Public ZokuseiUnit As eZokuseiUnit = eZokuseiUnit.Millimeter
    Public ShowOdFlag As Boolean = False
    Public MapSym As eMapSymbole = eMapSymbole.NoSymbol
    Public FolderExt As eFolderSelct = eFolderSelct.DmFile

End Class
