Imports System.Xml

''' <summary>
''' Holds the launcher settings twice: as an XmlDocument, and as fixed arrays of ten tags with ten
''' programs each. The expected order is to load doc, copy it into the arrays with doc_to_hensu,
''' edit the arrays, rebuild doc with hensu_to_doc, and then save. TagNaiyouIdou and TagNaiyouDelete
''' shift and clear whole tag slots when a tag is removed. RegRead reads string values under
''' HKEY_LOCAL_MACHINE.
''' </summary>
Module Kousei

    '----------------------------------------------------------------
    ' 構成体（Launcher.ini）
    '
    ' <launcher>
    '   <tag title="タイトル" image="01～10">
    '     <program name="名称" id="起動対象(引数付き)又はURL" iconpath="画像ファイル又は0" />
    '   </tag>
    ' </launcher>
    '----------------------------------------------------------------
    ' 構成体
    Public doc As New XmlDocument
    ' 構成ファイル（%AppData%\sharp\torvorix\Launcher.ini）
    Public appConfigPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\sharp\torvorix\Launcher.ini"
    ' タグの無い構成ファイルの内容
    Public KaranoNaiyo() As String = {"<?xml version=""1.0"" encoding=""utf-8""?>", "<launcher>", "</launcher>"}

    '----------------------------------------------------------------
    ' 構成体の変数部（タグ10個 × プログラム10個）
    '----------------------------------------------------------------
    ' タグのタイトル
    Public kousei_tag_title(9) As String
    ' タグの画像番号
    Public kousei_tag_image(9) As String
    ' タグ内のプログラムのname
    Public kousei_tag_programname(9, 9) As String
    ' タグ内のプログラムのid
    Public kousei_tag_programid(9, 9) As String
    ' タグ内のプログラムのiconpath
    Public kousei_tag_programicon(9, 9) As String
    ' タグ内のプログラムのアイコン
    Public IconImage(9, 9) As Icon
    ' ランタイム中のタグの表示位置
    Public TagsIndex As Integer = 0

    ''' ******************************************************************
    ''' 関数名  ：doc_to_hensu
    ''' 機能    ：構成体の内容を変数部に格納する
    ''' ******************************************************************
    Public Sub doc_to_hensu()
        ' Starting at -1 puts the first tag in slot 0. With no tags at all, LastTagIx ends at -1.
        Dim hIx As Integer = -1
        Dim hJx As Integer

        ' 変数部の初期化
        For hTagIx As Integer = 0 To 9
            ' Clearing every slot first leaves the slots past the last loaded tag as Nothing,
            ' which the display and write loops treat as empty.
            TagNaiyouDelete(hTagIx)
        Next
        ' These flags are reset so that a document without the product tags leaves them False.
        flasmmakerTagUmu = False
        accessmakerTagUmu = False
        ais1TagUmu = False

        ' "tag" selects only direct children of the root, in document order. The arrays hold ten
        ' entries, so an eleventh tag or program raises IndexOutOfRangeException, which main
        ' reports in a message box.
        For Each hTag As XmlElement In doc.DocumentElement.SelectNodes("tag")
            hIx = hIx + 1
            ' A missing attribute gives an empty string. An empty title counts as no tag in later
            ' checks, so such a tag is neither shown nor written back.
            kousei_tag_title(hIx) = hTag.GetAttribute("title")
            kousei_tag_image(hIx) = hTag.GetAttribute("image")
            hJx = -1
            For Each hProgram As XmlElement In hTag.SelectNodes("program")
                hJx = hJx + 1
                kousei_tag_programname(hIx, hJx) = hProgram.GetAttribute("name")
                ' A program without an id gets an empty id, which the display skips and
                ' hensu_to_doc does not write.
                kousei_tag_programid(hIx, hJx) = hProgram.GetAttribute("id")
                kousei_tag_programicon(hIx, hJx) = hProgram.GetAttribute("iconpath")
            Next

            ' 製品のタグの位置
            Select Case kousei_tag_title(hIx)
                Case "FLASMMAKER"
                    flasmmakerTagUmu = True
                    flasmmakerTagIx = hIx
                Case "ACCESSMAKER"
                    accessmakerTagUmu = True
                    accessmakerTagIx = hIx
                Case "AIS1"
                    ais1TagUmu = True
                    ais1TagIx = hIx
            End Select
        Next

        ' タグINI最終インデックス
        LastTagIx = hIx
    End Sub

    ''' ******************************************************************
    ''' 関数名  ：hensu_to_doc
    ''' 機能    ：変数部の内容を構成体に移し替える（タイトルの無いタグは書かない）
    ''' ******************************************************************
    Public Sub hensu_to_doc()
        ' RemoveAll drops every child tag and also any attributes of the root element.
        doc.DocumentElement.RemoveAll()
        For hIx As Integer = 0 To 9
            ' Only titled tags and programs with an id are written, so any gaps close on the next
            ' load. For example, programs in slots 0 and 2 come back as slots 0 and 1.
            If kousei_tag_title(hIx) <> Nothing Then
                Dim hTag As XmlElement = doc.CreateElement("tag")
                hTag.SetAttribute("title", kousei_tag_title(hIx))
                hTag.SetAttribute("image", kousei_tag_image(hIx))
                For hJx As Integer = 0 To 9
                    If kousei_tag_programid(hIx, hJx) <> Nothing Then
                        Dim hProgram As XmlElement = doc.CreateElement("program")
                        hProgram.SetAttribute("name", kousei_tag_programname(hIx, hJx))
                        hProgram.SetAttribute("id", kousei_tag_programid(hIx, hJx))
                        ' IconImage is not saved; it is rebuilt from iconpath at each start.
                        hProgram.SetAttribute("iconpath", kousei_tag_programicon(hIx, hJx))
                        hTag.AppendChild(hProgram)
                    End If
                Next
                doc.DocumentElement.AppendChild(hTag)
            End If
        Next
    End Sub

    ''' ******************************************************************
    ''' 関数名  ：TagNaiyouIdou
    ''' 機能    ：移動元のタグの内容を移動先のタグに移す
    ''' ******************************************************************
    Public Sub TagNaiyouIdou(ByVal hTo As Integer, ByVal hFrom As Integer)
        ' The Icon objects are copied by reference, so the source and target slots share them
        ' until the source is cleared.
        kousei_tag_title(hTo) = kousei_tag_title(hFrom)
        kousei_tag_image(hTo) = kousei_tag_image(hFrom)
        ' The callers shift from hTo + 1 into hTo upward from the removed slot, then clear slot 9.
        For hJx As Integer = 0 To 9
            kousei_tag_programname(hTo, hJx) = kousei_tag_programname(hFrom, hJx)
            kousei_tag_programid(hTo, hJx) = kousei_tag_programid(hFrom, hJx)
            kousei_tag_programicon(hTo, hJx) = kousei_tag_programicon(hFrom, hJx)
            IconImage(hTo, hJx) = IconImage(hFrom, hJx)
        Next
    End Sub

    ''' ******************************************************************
    ''' 関数名  ：TagNaiyouDelete
    ''' 機能    ：タグの内容を消去する
    ''' ******************************************************************
    Public Sub TagNaiyouDelete(ByVal hIx As Integer)
        ' Slots are set to Nothing, which the "<> Nothing" tests treat as empty.
        kousei_tag_title(hIx) = Nothing
        kousei_tag_image(hIx) = Nothing
        For hJx As Integer = 0 To 9
            kousei_tag_programname(hIx, hJx) = Nothing
            kousei_tag_programid(hIx, hJx) = Nothing
            kousei_tag_programicon(hIx, hJx) = Nothing
            ' This only drops the reference; the Icon object is not disposed here.
            IconImage(hIx, hJx) = Nothing
        Next
    End Sub

    ''' ******************************************************************
    ''' 関数名  ：RegRead
    ''' 機能    ：HKEY_LOCAL_MACHINEのレジストリの値を取得する
    ''' 戻り値  ：値の文字列（キー又は値が無い場合はNothing）
    ''' ******************************************************************
    Public Function RegRead(ByVal hKey As String, ByVal hName As String) As String
        ' GetValue gives Nothing when either the key or the value is missing, and CStr keeps
        ' Nothing. A numeric value such as DWORD 1 becomes "1".
        Return CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\" & hKey, hName, Nothing))
    End Function

End Module
